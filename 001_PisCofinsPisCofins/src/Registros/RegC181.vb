' Holds one C181 detail record, a PIS line that RegC180 keeps in its C181 list. Every field is a
' plain stored value with no checks. Only VL_ITEM is typed as Decimal, and the other amounts are
' held as text.
Namespace Registros
<ComClass()>
Public Class RegC181

    ''' <summary>
    ''' Fixed record type with no setter, so every instance reports C181.
    ''' </summary>
    Public ReadOnly Property REG As String
        Get
            Return "C181"
        End Get
    End Property

    Private privateCST_PIS As String
    Public Property CST_PIS As String
        Get
            Return privateCST_PIS
        End Get

        Set(ByVal Value As String)
            privateCST_PIS = Value
        End Set
    End Property

    Private privateCFOP As String
    Public Property CFOP As String
        Get
            Return privateCFOP
        End Get

        Set(ByVal Value As String)
            privateCFOP = Value
        End Set
    End Property

    ''' <summary>
    ''' RegC180.TotItem adds this value for each child, so it is the only field here that feeds a
    ''' computed total.
    ''' </summary>
    Private privateVL_ITEM As Decimal
    Public Property VL_ITEM As Decimal
        Get
            Return privateVL_ITEM
        End Get

        Set(ByVal Value As Decimal)
            privateVL_ITEM = Value
        End Set
    End Property

    ''' <summary>
    ''' Amounts and rates from here on are kept as text exactly as assigned, with no parsing or
    ''' rounding. Converting them is left to whatever reads them.
    ''' </summary>
    Private privateVL_DESC As String
    Public Property VL_DESC As String
        Get
            Return privateVL_DESC
        End Get

        Set(ByVal Value As String)
            privateVL_DESC = Value
        End Set
    End Property

    Private privateVL_BC_PIS As String
    Public Property VL_BC_PIS As String
        Get
            Return privateVL_BC_PIS
        End Get

        Set(ByVal Value As String)
            privateVL_BC_PIS = Value
        End Set
    End Property

    Private privateALIQ_PIS As String
    Public Property ALIQ_PIS As String
        Get
            Return privateALIQ_PIS
        End Get

        Set(ByVal Value As String)
            privateALIQ_PIS = Value
        End Set
    End Property

    Private privateQUANT_BC_PIS As String
    Public Property QUANT_BC_PIS As String
        Get
            Return privateQUANT_BC_PIS
        End Get

        Set(ByVal Value As String)
            privateQUANT_BC_PIS = Value
        End Set
    End Property

    Private privateALIQ_PIS_QUANT As String
    Public Property ALIQ_PIS_QUANT As String
        Get
            Return privateALIQ_PIS_QUANT
        End Get

        Set(ByVal Value As String)
            privateALIQ_PIS_QUANT = Value
        End Set
    End Property

    Private privateVL_PIS As String
    Public Property VL_PIS As String
        Get
            Return privateVL_PIS
        End Get

        Set(ByVal Value As String)
            privateVL_PIS = Value
        End Set
    End Property

    ''' <summary>
    ''' COD_CTA is free text and, like every other field, stays Nothing until set.
    ''' </summary>
    Private privateCOD_CTA As String
    Public Property COD_CTA As String
        Get
            Return privateCOD_CTA
        End Get

        Set(ByVal Value As String)
            privateCOD_CTA = Value
        End Set
    End Property

End Class
End Namespace
