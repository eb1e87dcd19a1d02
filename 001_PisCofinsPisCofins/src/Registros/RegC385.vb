' Holds one C385 record as COM-visible string properties, laid out like RegC381 but with COFINS
' fields.
Namespace Registros
<Microsoft.VisualBasic.ComClass()> Public Class RegC385
    Public ReadOnly Property REG() As String
        Get
            Return "C385"
        End Get
    End Property

    Public Property CST_COFINS() As String
    Public Property COD_ITEM() As String
    Public Property VL_ITEM() As String
    Public Property VL_BC_COFINS() As String
    Public Property ALIQ_COFINS() As String
    Public Property QUANT_BC_COFINS() As String
    Public Property ALIQ_COFINS_QUANT() As String
    ''' <summary>
    ''' Kept as given text, not computed from the base and rate.
    ''' </summary>
    Public Property VL_COFINS() As String
    Public Property COD_CTA() As String
End Class
End Namespace
