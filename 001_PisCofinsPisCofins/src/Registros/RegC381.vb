' Holds one C381 record as COM-visible string properties, with REG fixed to C381.
Namespace Registros
<Microsoft.VisualBasic.ComClass()> Public Class RegC381
    Public ReadOnly Property REG() As String
        Get
            Return "C381"
        End Get
    End Property

    Public Property CST_PIS() As String
    Public Property COD_ITEM() As String
    Public Property VL_ITEM() As String
    Public Property VL_BC_PIS() As String
    Public Property ALIQ_PIS() As String
    Public Property QUANT_BC_PIS() As String
    Public Property ALIQ_PIS_QUANT() As String
    ''' <summary>
    ''' Stored as given; no property derives it from VL_BC_PIS and ALIQ_PIS or from the quantity
    ''' fields.
    ''' </summary>
    Public Property VL_PIS() As String
    Public Property COD_CTA() As String
End Class
End Namespace
