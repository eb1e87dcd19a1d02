' Holds one C100 document record and its child records: a fixed REG code, a CodNf value, a set of
' text fields, lists for C110, C170, C175 and C190, and a single C120 object. Callers fill the
' scalar fields through setters and append children to the lists returned by the getters. Because
' each getter hands back the stored reference, those additions land in this record directly. No
' field is parsed, validated or derived from another, and ToString gives a short label built from
' NUM_DOC for display.
Imports PisCofins.PisCofins.Utils
Imports System.Collections.Generic

Namespace Registros
<Microsoft.VisualBasic.ComClass()> Public Class RegC100
#Region "Classe Registro"

    ''' <summary>
    ''' CodNf is stored like the other fields and is not checked for uniqueness, so two documents
    ''' may hold the same value.
    ''' </summary>
    Private privateCodNf As String
    Public Property CodNf() As String
        Set(ByVal value As String)
            privateCodNf = value
        End Set
        Get
            Return privateCodNf
        End Get
    End Property
    ''' <summary>
    ''' REG is read-only and always "C100", whatever the other fields hold.
    ''' </summary>
    Public ReadOnly Property REG() As String
        Get
            Return "C100"
        End Get
    End Property

    ''' <summary>
    ''' IND_OPER, IND_EMIT, IND_PGTO and IND_FRT accept any string, since no set of allowed values
    ''' is checked. An empty string or Nothing is kept as is.
    ''' </summary>
    Private privateIND_OPER As String
    Public Property IND_OPER() As String
        Set(ByVal value As String)
            privateIND_OPER = value
        End Set
        Get
            Return privateIND_OPER
        End Get
    End Property
    Private privateIND_EMIT As String
    Public Property IND_EMIT() As String
        Set(ByVal value As String)
            privateIND_EMIT = value
        End Set
        Get
            Return privateIND_EMIT
        End Get
    End Property
    Private privateCOD_PART As String
    Public Property COD_PART() As String
        Set(ByVal value As String)
            privateCOD_PART = value
        End Set
        Get
            Return privateCOD_PART
        End Get
    End Property
    Private privateCOD_MOD As String
    Public Property COD_MOD() As String
        Set(ByVal value As String)
            privateCOD_MOD = value
        End Set
        Get
            Return privateCOD_MOD
        End Get
    End Property
    Private privateCOD_SIT As String
    Public Property COD_SIT() As String
        Set(ByVal value As String)
            privateCOD_SIT = value
        End Set
        Get
            Return privateCOD_SIT
        End Get
    End Property
    Private privateSER As String
    Public Property SER() As String
        Set(ByVal value As String)
            privateSER = value
        End Set
        Get
            Return privateSER
        End Get
    End Property
    Private privateNUM_DOC As String
    Public Property NUM_DOC() As String
        Set(ByVal value As String)
            privateNUM_DOC = value
        End Set
        Get
            Return privateNUM_DOC
        End Get
    End Property
    ''' <summary>
    ''' CHV_NFE is not checked for length or content, so a truncated or padded value is stored and
    ''' returned unchanged.
    ''' </summary>
    Private privateCHV_NFE As String
    Public Property CHV_NFE() As String
        Set(ByVal value As String)
            privateCHV_NFE = value
        End Set
        Get
            Return privateCHV_NFE
        End Get
    End Property
    ''' <summary>
    ''' DT_DOC and DT_E_S are separate unchecked strings, so neither a date format nor any order
    ''' between them is enforced.
    ''' </summary>
    Private privateDT_DOC As String
    Public Property DT_DOC() As String
        Set(ByVal value As String)
            privateDT_DOC = value
        End Set
        Get
            Return privateDT_DOC
        End Get
    End Property
    Private privateDT_E_S As String
    Public Property DT_E_S() As String
        Set(ByVal value As String)
            privateDT_E_S = value
        End Set
        Get
            Return privateDT_E_S
        End Get
    End Property
    ''' <summary>
    ''' VL_DOC is not computed from VL_MERC, VL_DESC, VL_FRT or the other amounts. Setting VL_MERC
    ''' to "100,00" and VL_FRT to "10,00" leaves VL_DOC as Nothing until assigned, so a total can
    ''' disagree with its parts unless the caller keeps them in step.
    ''' </summary>
    Private privateVL_DOC As String
    Public Property VL_DOC() As String
        Set(ByVal value As String)
            privateVL_DOC = value
        End Set
        Get
            Return privateVL_DOC
        End Get
    End Property
    Private privateIND_PGTO As String
    Public Property IND_PGTO() As String
        Set(ByVal value As String)
            privateIND_PGTO = value
        End Set
        Get
            Return privateIND_PGTO
        End Get
    End Property
    Private privateVL_DESC As String
    Public Property VL_DESC() As String
        Set(ByVal value As String)
            privateVL_DESC = value
        End Set
        Get
            Return privateVL_DESC
        End Get
    End Property
    Private privateVL_ABAT_NT As String
    Public Property VL_ABAT_NT() As String
        Set(ByVal value As String)
            privateVL_ABAT_NT = value
        End Set
        Get
            Return privateVL_ABAT_NT
        End Get
    End Property
    Private privateVL_MERC As String
    Public Property VL_MERC() As String
        Set(ByVal value As String)
            privateVL_MERC = value
        End Set
        Get
            Return privateVL_MERC
        End Get
    End Property
    Private privateIND_FRT As String
    Public Property IND_FRT() As String
        Set(ByVal value As String)
            privateIND_FRT = value
        End Set
        Get
            Return privateIND_FRT
        End Get
    End Property
    Private privateVL_FRT As String
    Public Property VL_FRT() As String
        Set(ByVal value As String)
            privateVL_FRT = value
        End Set
        Get
            Return privateVL_FRT
        End Get
    End Property
    Private privateVL_SEG As String
    Public Property VL_SEG() As String
        Set(ByVal value As String)
            privateVL_SEG = value
        End Set
        Get
            Return privateVL_SEG
        End Get
    End Property
    Private privateVL_OUT_DA As String
    Public Property VL_OUT_DA() As String
        Set(ByVal value As String)
            privateVL_OUT_DA = value
        End Set
        Get
            Return privateVL_OUT_DA
        End Get
    End Property
    Private privateVL_BC_ICMS As String
    Public Property VL_BC_ICMS() As String
        Set(ByVal value As String)
            privateVL_BC_ICMS = value
        End Set
        Get
            Return privateVL_BC_ICMS
        End Get
    End Property
    Private privateVL_ICMS As String
    Public Property VL_ICMS() As String
        Set(ByVal value As String)
            privateVL_ICMS = value
        End Set
        Get
            Return privateVL_ICMS
        End Get
    End Property
    Private privateVL_BC_ICMS_ST As String
    Public Property VL_BC_ICMS_ST() As String
        Set(ByVal value As String)
            privateVL_BC_ICMS_ST = value
        End Set
        Get
            Return privateVL_BC_ICMS_ST
        End Get
    End Property
    Private privateVL_ICMS_ST As String
    Public Property VL_ICMS_ST() As String
        Set(ByVal value As String)
            privateVL_ICMS_ST = value
        End Set
        Get
            Return privateVL_ICMS_ST
        End Get
    End Property
    Private privateVL_IPI As String
    Public Property VL_IPI() As String
        Set(ByVal value As String)
            privateVL_IPI = value
        End Set
        Get
            Return privateVL_IPI
        End Get
    End Property
    ''' <summary>
    ''' VL_PIS and VL_COFINS are not summed from the C170 items, so the document-level value and the
    ''' item values are independent strings.
    ''' </summary>
    Private privateVL_PIS As String
    Public Property VL_PIS() As String
        Set(ByVal value As String)
            privateVL_PIS = value
        End Set
        Get
            Return privateVL_PIS
        End Get
    End Property
    Private privateVL_COFINS As String
    Public Property VL_COFINS() As String
        Set(ByVal value As String)
            privateVL_COFINS = value
        End Set
        Get
            Return privateVL_COFINS
        End Get
    End Property
    Private privateVL_PIS_ST As String
    Public Property VL_PIS_ST() As String
        Set(ByVal value As String)
            privateVL_PIS_ST = value
        End Set
        Get
            Return privateVL_PIS_ST
        End Get
    End Property
    Private privateVL_COFINS_ST As String
    Public Property VL_COFINS_ST() As String
        Set(ByVal value As String)
            privateVL_COFINS_ST = value
        End Set
        Get
            Return privateVL_COFINS_ST
        End Get
    End Property
    ''' <summary>
    ''' RegC010 also has a COD_FILIAL, but the two are not linked, so a document placed under a C010
    ''' may carry a different value.
    ''' </summary>
    Private privateCOD_FILIAL As String
    Public Property COD_FILIAL() As String
        Set(ByVal value As String)
            privateCOD_FILIAL = value
        End Set
        Get
            Return privateCOD_FILIAL
        End Get
    End Property
    ''' <summary>
    ''' Each list-type child field is created empty when the object is constructed. Every RegC100
    ''' therefore has its own lists, and callers can Add at once without first assigning a list.
    ''' </summary>
    Private privateC110 As New List(Of RegC110)
    Public Property C110 As List(Of RegC110)
        Set(ByVal value As List(Of RegC110))
            privateC110 = value
        End Set
        Get
            Return privateC110
        End Get
    End Property
    ''' <summary>
    ''' C120 is a single object rather than a list, so a document holds at most one RegC120 through
    ''' this property. It is created eagerly and is never Nothing unless a caller assigns Nothing.
    ''' </summary>
    Private privateC120 As New RegC120
    Public Property C120 As RegC120
        Set(ByVal value As RegC120)
            privateC120 = value
        End Set
        Get
            Return privateC120
        End Get
    End Property
    ''' <summary>
    ''' The setter swaps in the given list as a reference. A list shared with another RegC100 is
    ''' then changed through both, and assigning Nothing makes later Add calls through the getter
    ''' throw NullReferenceException.
    ''' </summary>
    Private privateC170 As New List(Of RegC170)
    Public Property C170 As List(Of RegC170)
        Set(ByVal value As List(Of RegC170))
            privateC170 = value
        End Set
        Get
            Return privateC170
        End Get
    End Property
    Private privateC175 As New List(Of RegC175)
    Public Property C175 As List(Of RegC175)
        Set(ByVal value As List(Of RegC175))
            privateC175 = value
        End Set
        Get
            Return privateC175
        End Get
    End Property
    Private privateC190 As New List(Of RegC190)
    Public Property C190 As List(Of RegC190)
        Set(ByVal value As List(Of RegC190))
            privateC190 = value
        End Set
        Get
            Return privateC190
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Returns a display label, not the record in file form. With NUM_DOC set to "123" it yields
    ''' "[nota 123 ]"; with NUM_DOC unset, the &amp; operator treats Nothing as an empty string and
    ''' gives "[nota  ]".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return "[nota " & NUM_DOC & " ]"
    End Function

End Class
End Namespace
