' Holds one C185 detail record, the COFINS counterpart of RegC181, kept in RegC180's C185 list. It
' has the same layout, with COFINS fields in place of the PIS ones. Fields are plain stored values
' without checks. VL_ITEM is Decimal and the other amounts are text.
Namespace Registros
<ComClass()>
Public Class RegC185

    ''' <summary>
    ''' Fixed record type with no setter, so every instance reports C185.
    ''' </summary>
    Public ReadOnly Property REG As String
        Get
            Return "C185"
        End Get
    End Property

    Private privateCST_COFINS As String
    Public Property CST_COFINS As String
        Get
            Return privateCST_COFINS
        End Get

        Set(ByVal Value As String)
            privateCST_COFINS = Value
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
    ''' RegC180.TotItem reads only the C181 list, so this VL_ITEM never enters that total.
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
    ''' Discount, base, rates and the COFINS value are held as text as assigned. No field here is
    ''' parsed or checked against another.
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

    Private privateVL_BC_COFINS As String
    Public Property VL_BC_COFINS As String
        Get
            Return privateVL_BC_COFINS
        End Get

        Set(ByVal Value As String)
            privateVL_BC_COFINS = Value
        End Set
    End Property

    Private privateALIQ_COFINS As String
    Public Property ALIQ_COFINS As String
        Get
            Return privateALIQ_COFINS
        End Get

        Set(ByVal Value As String)
            privateALIQ_COFINS = Value
        End Set
    End Property

    ''' <summary>
    ''' The quantity base and the rate per quantity are separate text fields from VL_BC_COFINS and
    ''' ALIQ_COFINS. Nothing here prevents both pairs from being set.
    ''' </summary>
    Private privateQUANT_BC_COFINS As String
    Public Property QUANT_BC_COFINS As String
        Get
            Return privateQUANT_BC_COFINS
        End Get

        Set(ByVal Value As String)
            privateQUANT_BC_COFINS = Value
        End Set
    End Property

    Private privateALIQ_COFINS_QUANT As String
    Public Property ALIQ_COFINS_QUANT As String
        Get
            Return privateALIQ_COFINS_QUANT
        End Get

        Set(ByVal Value As String)
            privateALIQ_COFINS_QUANT = Value
        End Set
    End Property

    Private privateVL_COFINS As String
    Public Property VL_COFINS As String
        Get
            Return privateVL_COFINS
        End Get

        Set(ByVal Value As String)
            privateVL_COFINS = Value
        End Set
    End Property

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
