' Holds tax-record data in memory for the C500 and C600 families of entries. Each class is a set
' of string properties plus a read-only REG getter that returns a fixed record code. RegC500 is
' the only class that links to other types: it owns one list of RegC501 and one list of RegC505,
' so a document and its item lines travel as one object graph. No member validates, converts or
' totals anything; every value comes back as the exact string assigned. Each of the eight classes
' carries ComClass, which exposes its public members to COM clients through the implicit
' parameterless constructor.
#Region "Imports"

Imports System
Imports System.Collections.Generic

#End Region

Namespace Registros

#Region "C500 Registros de Documentos Fiscais de Energia Elétrica"

    ''' <summary>
    ''' REGISTRO C500: REGISTRO DE DOCUMENTOS FISCAIS DE ENERGIA ELÉTRICA (CÓDIGO 06), 
    ''' MODELO 28 (EMISSÃO PRÓPRIA), 29 (CONSOLIDAÇÃO DE DOCUMENTOS DE ENERGIA ELÉTRICA DO
    ''' CÓDIGO 06) E 30 (CONSOLIDAÇÃO DE DOCUMENTOS DE ÁGUA, GÁS, SERVIÇOS DE 
    ''' COMUNICAÇÃO E TELECOMUNICAÇÃO)
    ''' </summary>
    <ComClass()>
    Public Class RegC500

        ''' <summary>
        ''' REG has no setter and no backing field. The getter returns the literal "C500" on every
        ''' call, so each RegC500 reports the same record code whatever else it holds, and a caller
        ''' cannot relabel it.
        ''' </summary>
        Public ReadOnly Property REG() As String
            Get
                Return "C500"
            End Get
        End Property

        ''' <summary>
        ''' COD_PART keeps whatever string is assigned, with no length, format or null check. A
        ''' fresh instance returns Nothing until it is set, because a String field starts without a
        ''' value.
        ''' </summary>
        Public Property COD_PART() As String
            Get
                Return privateCOD_PART
            End Get
            Set(ByVal Value As String)
                privateCOD_PART = Value
            End Set
        End Property
        ''' <summary>
        ''' The backing field is declared after its property. VB resolves members regardless of
        ''' order, so this layout has no effect on behaviour.
        ''' </summary>
        Private privateCOD_PART As String

        ''' <summary>
        ''' COD_MOD is free text like every other field here. Nothing ties it to the model codes
        ''' named in the class summary, so a value outside them is kept as given.
        ''' </summary>
        Public Property COD_MOD() As String
            Get
                Return privateCOD_MOD
            End Get
            Set(ByVal Value As String)
                privateCOD_MOD = Value
            End Set
        End Property
        Private privateCOD_MOD As String

        ''' <summary>
        ''' COD_SIT is stored unchanged. No code here reacts to its value, for example by clearing
        ''' amounts when it marks a cancelled document.
        ''' </summary>
        Public Property COD_SIT() As String
            Get
                Return privateCOD_SIT
            End Get
            Set(ByVal Value As String)
                privateCOD_SIT = Value
            End Set
        End Property
        Private privateCOD_SIT As String

        Public Property SER() As String
            Get
                Return privateSER
            End Get
            Set(ByVal Value As String)
                privateSER = Value
            End Set
        End Property
        Private privateSER As String

        Public Property SUBSER() As String
            Get
                Return privateSUBSER
            End Get
            Set(ByVal Value As String)
                privateSUBSER = Value
            End Set
        End Property
        Private privateSUBSER As String

        ''' <summary>
        ''' NUM_DOC is a String, so leading zeros survive. Assigning "000123" returns "000123",
        ''' where a numeric type would have reduced it to 123.
        ''' </summary>
        Public Property NUM_DOC() As String
            Get
                Return privateNUM_DOC
            End Get
            Set(ByVal Value As String)
                privateNUM_DOC = Value
            End Set
        End Property
        Private privateNUM_DOC As String

        ''' <summary>
        ''' DT_DOC and DT_ENT hold dates as text and are never parsed. A value such as "31022024" is
        ''' accepted and returned unchanged, and nothing here checks that the entry date falls on or
        ''' after the document date.
        ''' </summary>
        Public Property DT_DOC() As String
            Get
                Return privateDT_DOC
            End Get
            Set(ByVal Value As String)
                privateDT_DOC = Value
            End Set
        End Property
        Private privateDT_DOC As String

        Public Property DT_ENT() As String
            Get
                Return privateDT_ENT
            End Get
            Set(ByVal Value As String)
                privateDT_ENT = Value
            End Set
        End Property
        Private privateDT_ENT As String

        ''' <summary>
        ''' VL_DOC holds an amount as text, so the decimal separator and precision are whatever the
        ''' caller wrote. "1500,00" and "1500.00" are both stored as given, and no code here treats
        ''' them as equal.
        ''' </summary>
        Public Property VL_DOC() As String
            Get
                Return privateVL_DOC
            End Get
            Set(ByVal Value As String)
                privateVL_DOC = Value
            End Set
        End Property
        Private privateVL_DOC As String

        Public Property VL_ICMS() As String
            Get
                Return privateVL_ICMS
            End Get
            Set(ByVal Value As String)
                privateVL_ICMS = Value
            End Set
        End Property
        Private privateVL_ICMS As String

        Public Property COD_INF() As String
            Get
                Return privateCOD_INF
            End Get
            Set(ByVal Value As String)
                privateCOD_INF = Value
            End Set
        End Property
        Private privateCOD_INF As String

        ''' <summary>
        ''' VL_PIS and VL_COFINS on the header are not summed from the child lists. With two C501
        ''' items whose VL_PIS are "10" and "5", this property still returns whatever was last
        ''' assigned to it, or Nothing if it was never set.
        ''' </summary>
        Public Property VL_PIS() As String
            Get
                Return privateVL_PIS
            End Get
            Set(ByVal Value As String)
                privateVL_PIS = Value
            End Set
        End Property
        Private privateVL_PIS As String

        Public Property VL_COFINS() As String
            Get
                Return privateVL_COFINS
            End Get
            Set(ByVal Value As String)
                privateVL_COFINS = Value
            End Set
        End Property
        Private privateVL_COFINS As String

        ''' <summary>
        ''' CHV_DOCe keeps its mixed-case spelling. VB name lookup ignores case, so code can also
        ''' write CHV_DOCE, but reflection reports the declared spelling.
        ''' </summary>
        Public Property CHV_DOCe() As String
            Get
                Return privateCHV_DOCe
            End Get
            Set(ByVal Value As String)
                privateCHV_DOCe = Value
            End Set
        End Property
        Private privateCHV_DOCe As String

        ''' <summary>
        ''' The list is created with the object, so a new RegC500 has an empty, non-null C501 list,
        ''' and children can be added at once with C501.Add.
        ''' </summary>
        Private privateC501 As New List(Of RegC501)
        ''' <summary>
        ''' The getter hands out the list itself, not a copy, so adding or removing through the
        ''' returned reference changes this document's items directly. The setter stores the given
        ''' reference as is, including Nothing, after which C501.Add throws a
        ''' NullReferenceException.
        ''' </summary>
        Public Property C501() As List(Of RegC501)
            Get
                Return privateC501
            End Get
            Set(ByVal value As List(Of RegC501))
                privateC501 = value
            End Set
        End Property

        ''' <summary>
        ''' This follows the same pattern as C501: an empty list from construction. It is kept
        ''' separate, so the PIS item lines and the COFINS item lines of one document sit in two
        ''' parallel collections.
        ''' </summary>
        Private privateC505 As New List(Of RegC505)
        ''' <summary>
        ''' Assigning a list here shares it. Later changes made through the caller's variable appear
        ''' in this document, and one list assigned to two documents makes them share the same
        ''' COFINS lines.
        ''' </summary>
        Public Property C505() As List(Of RegC505)
            Get
                Return privateC505
            End Get
            Set(ByVal value As List(Of RegC505))
                privateC505 = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' REGISTRO C501: REGISTRO DE ITENS DO DOCUMENTO (CÓDIGO 06), MODELO 28 
    '''                (EMISSÃO PRÓPRIA), 29 (CONSOLIDAÇÃO DE DOCUMENTOS DE ENERGIA 
    '''               ELÉTRICA DO CÓDIGO 06) E 30 (CONSOLIDAÇÃO DE DOCUMENTOS 
    '''               DE ÁGUA, GÁS, SERVIÇOS DE COMUNICAÇÃO E 
    '''               TELECOMUNICAÇÃO)
    ''' </summary>
    <ComClass()>
    Public Class RegC501

        ''' <summary>
        ''' Returns the fixed code "C501". The fields mirror RegC505, with PIS names where that
        ''' class has COFINS names, so the type and this code are what tell the two apart.
        ''' </summary>
        Public ReadOnly Property REG() As String
            Get
                Return "C501"
            End Get
        End Property

        ''' <summary>
        ''' CST_PIS is not checked against any table of codes, so any text is stored.
        ''' </summary>
        Public Property CST_PIS() As String
            Get
                Return privateCST_PIS
            End Get
            Set(ByVal Value As String)
                privateCST_PIS = Value
            End Set
        End Property
        Private privateCST_PIS As String

        ''' <summary>
        ''' VL_ITEM, VL_BC_PIS, ALIQ_PIS and VL_PIS are stored independently, and nothing computes
        ''' the tax from base times rate. With base "100" and rate "1,65", VL_PIS stays whatever was
        ''' assigned rather than becoming "1,65".
        ''' </summary>
        Public Property VL_ITEM() As String
            Get
                Return privateVL_ITEM
            End Get
            Set(ByVal Value As String)
                privateVL_ITEM = Value
            End Set
        End Property
        Private privateVL_ITEM As String

        ''' <summary>
        ''' NAT_BC_CRED appears here and in RegC505 but not in RegC601 or RegC605. It is plain text
        ''' with no link to any lookup.
        ''' </summary>
        Public Property NAT_BC_CRED() As String
            Get
                Return privateNAT_BC_CRED
            End Get
            Set(ByVal Value As String)
                privateNAT_BC_CRED = Value
            End Set
        End Property
        Private privateNAT_BC_CRED As String

        Public Property VL_BC_PIS() As String
            Get
                Return privateVL_BC_PIS
            End Get
            Set(ByVal Value As String)
                privateVL_BC_PIS = Value
            End Set
        End Property
        Private privateVL_BC_PIS As String

        ''' <summary>
        ''' ALIQ_PIS is a string, so the rate keeps its written form. Nothing here decides whether
        ''' "1,65" is a percentage or a fraction.
        ''' </summary>
        Public Property ALIQ_PIS() As String
            Get
                Return privateALIQ_PIS
            End Get
            Set(ByVal Value As String)
                privateALIQ_PIS = Value
            End Set
        End Property
        Private privateALIQ_PIS As String

        Public Property VL_PIS() As String
            Get
                Return privateVL_PIS
            End Get
            Set(ByVal Value As String)
                privateVL_PIS = Value
            End Set
        End Property
        Private privateVL_PIS As String

        ''' <summary>
        ''' COD_CTA is stored as given, with no check that the account exists anywhere.
        ''' </summary>
        Public Property COD_CTA() As String
            Get
                Return privateCOD_CTA
            End Get
            Set(ByVal Value As String)
                privateCOD_CTA = Value
            End Set
        End Property
        Private privateCOD_CTA As String

    End Class

    ''' <summary>
    ''' REGISTRO C505: REGISTRO DE OPERAÇÕES COM PIS/PASEP E COFINS DO DOCUMENTO
    '''                FISCAL (CÓDIGO 06), MODELO 28 (EMISSÃO PRÓPRIA), 29
    '''                (CONSOLIDAÇÃO DE DOCUMENTOS DE ENERGIA ELÉTRICA DO
    '''                CÓDIGO 06) E 30 (CONSOLIDAÇÃO DE DOCUMENTOS DE ÁGUA, GÁS,
    '''                SERVIÇOS DE COMUNICAÇÃO E TELECOMUNICAÇÃO)
    ''' </summary>
    <ComClass()>
    Public Class RegC505

        ''' <summary>
        ''' Returns the fixed code "C505" from a literal, like the other REG getters.
        ''' </summary>
        Public ReadOnly Property REG() As String
            Get
                Return "C505"
            End Get
        End Property

        ''' <summary>
        ''' CST_COFINS is free text, just as CST_PIS is in RegC501, and the two are not compared.
        ''' </summary>
        Public Property CST_COFINS() As String
            Get
                Return privateCST_COFINS
            End Get
            Set(ByVal Value As String)
                privateCST_COFINS = Value
            End Set
        End Property
        Private privateCST_COFINS As String

        Public Property VL_ITEM() As String
            Get
                Return privateVL_ITEM
            End Get
            Set(ByVal Value As String)
                privateVL_ITEM = Value
            End Set
        End Property
        Private privateVL_ITEM As String

        Public Property NAT_BC_CRED() As String
            Get
                Return privateNAT_BC_CRED
            End Get
            Set(ByVal Value As String)
                privateNAT_BC_CRED = Value
            End Set
        End Property
        Private privateNAT_BC_CRED As String

        ''' <summary>
        ''' The COFINS base, rate and value are not linked. With base "100" and rate "7,6",
        ''' VL_COFINS stays as assigned rather than being derived as "7,60".
        ''' </summary>
        Public Property VL_BC_COFINS() As String
            Get
                Return privateVL_BC_COFINS
            End Get
            Set(ByVal Value As String)
                privateVL_BC_COFINS = Value
            End Set
        End Property
        Private privateVL_BC_COFINS As String

        Public Property ALIQ_COFINS() As String
            Get
                Return privateALIQ_COFINS
            End Get
            Set(ByVal Value As String)
                privateALIQ_COFINS = Value
            End Set
        End Property
        Private privateALIQ_COFINS As String

        Public Property VL_COFINS() As String
            Get
                Return privateVL_COFINS
            End Get
            Set(ByVal Value As String)
                privateVL_COFINS = Value
            End Set
        End Property
        Private privateVL_COFINS As String

        ''' <summary>
        ''' COD_CTA is kept as raw text, separately from the same-named property in RegC501.
        ''' </summary>
        Public Property COD_CTA() As String
            Get
                Return privateCOD_CTA
            End Get
            Set(ByVal Value As String)
                privateCOD_CTA = Value
            End Set
        End Property
        Private privateCOD_CTA As String

    End Class

#End Region

#Region "C509 Registros de Outras Informações"

    ''' <summary>
    ''' REGISTRO C509: REGISTRO COMPLEMENTAR DO DOCUMENTO (CÓDIGO 06), MODELO 28 
    '''                (EMISSÃO PRÓPRIA), 29 (CONSOLIDAÇÃO DE DOCUMENTOS DE ENERGIA 
    '''                ELÉTRICA DO CÓDIGO 06) E 30 (CONSOLIDAÇÃO DE DOCUMENTOS 
    '''                DE ÁGUA, GÁS, SERVIÇOS DE COMUNICAÇÃO E TELECOMUNICAÇÃO), 
    '''                RELATIVO A PROCESSOS JUDICIAIS 
    '''               (ADMINISTRATIVOS)
    ''' </summary>
    <ComClass()>
    Public Class RegC509

        ''' <summary>
        ''' Returns "C509". RegC500 keeps no list of RegC509, so no member of these classes links a
        ''' process record to the document it complements.
        ''' </summary>
        Public ReadOnly Property REG() As String
            Get
                Return "C509"
            End Get
        End Property

        ''' <summary>
        ''' NUM_PROC is stored as text, so any punctuation or leading zeros in a process number are
        ''' preserved exactly.
        ''' </summary>
        Public Property NUM_PROC() As String
            Get
                Return privateNUM_PROC
            End Get
            Set(ByVal Value As String)
                privateNUM_PROC = Value
            End Set
        End Property
        Private privateNUM_PROC As String

        ''' <summary>
        ''' IND_PROC accepts any string of any length; no code restricts it to a single indicator
        ''' character.
        ''' </summary>
        Public Property IND_PROC() As String
            Get
                Return privateIND_PROC
            End Get
            Set(ByVal Value As String)
                privateIND_PROC = Value
            End Set
        End Property
        Private privateIND_PROC As String

    End Class

#End Region

#Region "C600 Registros de Cupom Fiscal Eletrônico - ECF"

    ''' <summary>
    ''' REGISTRO C600: CONSOLIDAÇÃO DIÁRIA DE NOTAS FISCAIS/CONTAS DE ENERGIA
    '''                ELÉTRICA (CÓDIGO 06), NOTAS FISCAIS/CONTAS DE FORNECIMENTO
    '''                DE ÁGUA CANALIZADA (CÓDIGO 29), NOTAS FISCAIS/CONTAS DE
    '''                FORNECIMENTO DE GÁS (CÓDIGO 28), NOTAS FISCAIS/CONTAS DE
    '''                SERVIÇOS DE COMUNICAÇÃO (CÓDIGO 21), NOTAS FISCAIS/CONTAS
    '''                DE SERVIÇOS DE TELECOMUNICAÇÃO (CÓDIGO 22), EMITIDOS POR
    '''                EQUIPAMENTO EMISSOR DE CUPOM FISCAL (ECF) - MODELO 2D
    ''' </summary>
    <ComClass()>
    Public Class RegC600

        ''' <summary>
        ''' Returns "C600". Unlike RegC500, this class owns no child lists, so no member here
        ''' attaches RegC601 or RegC605 objects to it.
        ''' </summary>
        Public ReadOnly Property REG() As String
            Get
                Return "C600"
            End Get
        End Property

        ''' <summary>
        ''' COD_MOD is stored unchecked, as in RegC500, even though the two classes describe
        ''' different document models.
        ''' </summary>
        Public Property COD_MOD() As String
            Get
                Return privateCOD_MOD
            End Get
            Set(ByVal Value As String)
                privateCOD_MOD = Value
            End Set
        End Property
        Private privateCOD_MOD As String

        ''' <summary>
        ''' COD_MUN is held as text, so a municipality code keeps any leading zeros intact.
        ''' </summary>
        Public Property COD_MUN() As String
            Get
                Return privateCOD_MUN
            End Get
            Set(ByVal Value As String)
                privateCOD_MUN = Value
            End Set
        End Property
        Private privateCOD_MUN As String

        Public Property SER() As String
            Get
                Return privateSER
            End Get
            Set(ByVal Value As String)
                privateSER = Value
            End Set
        End Property
        Private privateSER As String

        Public Property SUBSER() As String
            Get
                Return privateSUBSER
            End Get
            Set(ByVal Value As String)
                privateSUBSER = Value
            End Set
        End Property
        Private privateSUBSER As String

        Public Property COD_CONS() As String
            Get
                Return privateCOD_CONS
            End Get
            Set(ByVal Value As String)
                privateCOD_CONS = Value
            End Set
        End Property
        Private privateCOD_CONS As String

        ''' <summary>
        ''' QTD_CONS and QTD_CANC are counts stored as strings. Nothing checks that the cancelled
        ''' count does not exceed the consolidated one, so "5" and "9" are both accepted.
        ''' </summary>
        Public Property QTD_CONS() As String
            Get
                Return privateQTD_CONS
            End Get
            Set(ByVal Value As String)
                privateQTD_CONS = Value
            End Set
        End Property
        Private privateQTD_CONS As String

        Public Property QTD_CANC() As String
            Get
                Return privateQTD_CANC
            End Get
            Set(ByVal Value As String)
                privateQTD_CANC = Value
            End Set
        End Property
        Private privateQTD_CANC As String

        ''' <summary>
        ''' DT_DOC is a single date string per consolidation, never parsed or compared with any
        ''' other date.
        ''' </summary>
        Public Property DT_DOC() As String
            Get
                Return privateDT_DOC
            End Get
            Set(ByVal Value As String)
                privateDT_DOC = Value
            End Set
        End Property
        Private privateDT_DOC As String

        ''' <summary>
        ''' VL_DOC and the component values below it are not reconciled. With VL_FORN "80" and
        ''' VL_TERC "20", VL_DOC still returns whatever was assigned, not "100".
        ''' </summary>
        Public Property VL_DOC() As String
            Get
                Return privateVL_DOC
            End Get
            Set(ByVal Value As String)
                privateVL_DOC = Value
            End Set
        End Property
        Private privateVL_DOC As String

        Public Property VL_DESC() As String
            Get
                Return privateVL_DESC
            End Get
            Set(ByVal Value As String)
                privateVL_DESC = Value
            End Set
        End Property
        Private privateVL_DESC As String

        ''' <summary>
        ''' CONS is a separate free-text field, independent of QTD_CONS and COD_CONS, and no code
        ''' here relates them.
        ''' </summary>
        Public Property CONS() As String
            Get
                Return privateCONS
            End Get
            Set(ByVal Value As String)
                privateCONS = Value
            End Set
        End Property
        Private privateCONS As String

        Public Property VL_FORN() As String
            Get
                Return privateVL_FORN
            End Get
            Set(ByVal Value As String)
                privateVL_FORN = Value
            End Set
        End Property
        Private privateVL_FORN As String

        Public Property VL_SERV_NT() As String
            Get
                Return privateVL_SERV_NT
            End Get
            Set(ByVal Value As String)
                privateVL_SERV_NT = Value
            End Set
        End Property
        Private privateVL_SERV_NT As String

        Public Property VL_TERC() As String
            Get
                Return privateVL_TERC
            End Get
            Set(ByVal Value As String)
                privateVL_TERC = Value
            End Set
        End Property
        Private privateVL_TERC As String

        Public Property VL_DA() As String
            Get
                Return privateVL_DA
            End Get
            Set(ByVal Value As String)
                privateVL_DA = Value
            End Set
        End Property
        Private privateVL_DA As String

        ''' <summary>
        ''' VL_BC_ICMS and VL_ICMS are independent strings, so the tax value is never checked
        ''' against its base.
        ''' </summary>
        Public Property VL_BC_ICMS() As String
            Get
                Return privateVL_BC_ICMS
            End Get
            Set(ByVal Value As String)
                privateVL_BC_ICMS = Value
            End Set
        End Property
        Private privateVL_BC_ICMS As String

        Public Property VL_ICMS() As String
            Get
                Return privateVL_ICMS
            End Get
            Set(ByVal Value As String)
                privateVL_ICMS = Value
            End Set
        End Property
        Private privateVL_ICMS As String

        ''' <summary>
        ''' The substitution base and value pair behaves the same way: both are stored as given,
        ''' with no arithmetic between them.
        ''' </summary>
        Public Property VL_BC_ICMS_ST() As String
            Get
                Return privateVL_BC_ICMS_ST
            End Get
            Set(ByVal Value As String)
                privateVL_BC_ICMS_ST = Value
            End Set
        End Property
        Private privateVL_BC_ICMS_ST As String

        Public Property VL_ICMS_ST() As String
            Get
                Return privateVL_ICMS_ST
            End Get
            Set(ByVal Value As String)
                privateVL_ICMS_ST = Value
            End Set
        End Property
        Private privateVL_ICMS_ST As String

        ''' <summary>
        ''' The header VL_PIS is not summed from any RegC601 values, because this class holds no
        ''' reference to them.
        ''' </summary>
        Public Property VL_PIS() As String
            Get
                Return privateVL_PIS
            End Get
            Set(ByVal Value As String)
                privateVL_PIS = Value
            End Set
        End Property
        Private privateVL_PIS As String

        Public Property VL_COFINS() As String
            Get
                Return privateVL_COFINS
            End Get
            Set(ByVal Value As String)
                privateVL_COFINS = Value
            End Set
        End Property
        Private privateVL_COFINS As String

    End Class

    ''' <summary>
    ''' REGISTRO C601: DOCUMENTO - REGISTRO DE IDENTIFICAÇÃO DO ITEM DOCUMENTO
    '''                VALORES DO PIS
    ''' </summary>
    <ComClass()>
    Public Class RegC601

        ''' <summary>
        ''' Returns the fixed code "C601" on every call.
        ''' </summary>
        Public ReadOnly Property REG() As String
            Get
                Return "C601"
            End Get
        End Property

        ''' <summary>
        ''' CST_PIS is free text with no code table behind it.
        ''' </summary>
        Public Property CST_PIS() As String
            Get
                Return privateCST_PIS
            End Get
            Set(ByVal Value As String)
                privateCST_PIS = Value
            End Set
        End Property
        Private privateCST_PIS As String

        ''' <summary>
        ''' Apart from lacking NAT_BC_CRED, this class has the same fields as RegC501. VL_PIS is
        ''' again not computed from VL_BC_PIS and ALIQ_PIS.
        ''' </summary>
        Public Property VL_ITEM() As String
            Get
                Return privateVL_ITEM
            End Get
            Set(ByVal Value As String)
                privateVL_ITEM = Value
            End Set
        End Property
        Private privateVL_ITEM As String

        Public Property VL_BC_PIS() As String
            Get
                Return privateVL_BC_PIS
            End Get
            Set(ByVal Value As String)
                privateVL_BC_PIS = Value
            End Set
        End Property
        Private privateVL_BC_PIS As String

        Public Property ALIQ_PIS() As String
            Get
                Return privateALIQ_PIS
            End Get
            Set(ByVal Value As String)
                privateALIQ_PIS = Value
            End Set
        End Property
        Private privateALIQ_PIS As String

        Public Property VL_PIS() As String
            Get
                Return privateVL_PIS
            End Get
            Set(ByVal Value As String)
                privateVL_PIS = Value
            End Set
        End Property
        Private privateVL_PIS As String

        Public Property COD_CTA() As String
            Get
                Return privateCOD_CTA
            End Get
            Set(ByVal Value As String)
                privateCOD_CTA = Value
            End Set
        End Property
        Private privateCOD_CTA As String

    End Class

    ''' <summary>
    ''' REGISTRO C605 -DOCUMENTO - REGISTRO DE IDENTIFICAÇÃO DO ITEM DOCUMENTO 
    '''                VALORES DA COFINS
    ''' </summary>
    <ComClass()>
    Public Class RegC605

        ''' <summary>
        ''' Returns the fixed code "C605" on every call.
        ''' </summary>
        Public ReadOnly Property REG() As String
            Get
                Return "C605"
            End Get
        End Property

        Public Property CST_COFINS() As String
            Get
                Return privateCST_COFINS
            End Get
            Set(ByVal Value As String)
                privateCST_COFINS = Value
            End Set
        End Property
        Private privateCST_COFINS As String

        ''' <summary>
        ''' These fields mirror RegC601 with COFINS names. VL_COFINS is not derived from
        ''' VL_BC_COFINS and ALIQ_COFINS, so any mismatch between them is kept as assigned.
        ''' </summary>
        Public Property VL_ITEM() As String
            Get
                Return privateVL_ITEM
            End Get
            Set(ByVal Value As String)
                privateVL_ITEM = Value
            End Set
        End Property
        Private privateVL_ITEM As String

        Public Property VL_BC_COFINS() As String
            Get
                Return privateVL_BC_COFINS
            End Get
            Set(ByVal Value As String)
                privateVL_BC_COFINS = Value
            End Set
        End Property
        Private privateVL_BC_COFINS As String

        Public Property ALIQ_COFINS() As String
            Get
                Return privateALIQ_COFINS
            End Get
            Set(ByVal Value As String)
                privateALIQ_COFINS = Value
            End Set
        End Property
        Private privateALIQ_COFINS As String

        Public Property VL_COFINS() As String
            Get
                Return privateVL_COFINS
            End Get
            Set(ByVal Value As String)
                privateVL_COFINS = Value
            End Set
        End Property
        Private privateVL_COFINS As String

        Public Property COD_CTA() As String
            Get
                Return privateCOD_CTA
            End Get
            Set(ByVal Value As String)
                privateCOD_CTA = Value
            End Set
        End Property
        Private privateCOD_CTA As String

    End Class

    ''' <summary>
    ''' REGISTRO C609 - REGISTROS DE PROCESSO REFERENCIADO
    ''' </summary>
    <ComClass()>
    Public Class RegC609

        ''' <summary>
        ''' Returns "C609". The class has the same two fields as RegC509 but is a separate type, so
        ''' a RegC509 cannot be passed where a RegC609 is expected.
        ''' </summary>
        Public ReadOnly Property REG() As String
            Get
                Return "C609"
            End Get
        End Property

        ''' <summary>
        ''' NUM_PROC is stored verbatim, with no format check on the process number.
        ''' </summary>
        Public Property NUM_PROC() As String
            Get
                Return privateNUM_PROC
            End Get
            Set(ByVal Value As String)
                privateNUM_PROC = Value
            End Set
        End Property
        Private privateNUM_PROC As String

        ''' <summary>
        ''' IND_PROC is unvalidated text, exactly as in RegC509.
        ''' </summary>
        Public Property IND_PROC() As String
            Get
                Return privateIND_PROC
            End Get
            Set(ByVal Value As String)
                privateIND_PROC = Value
            End Set
        End Property
        Private privateIND_PROC As String

    End Class

#End Region

End Namespace
