' Holds one C396 record as COM-visible string properties, carrying both PIS and COFINS values for
' a single item side by side.
Namespace Registros
<Microsoft.VisualBasic.ComClass()> Public Class RegC396
    Public ReadOnly Property REG() As String
        Get
            Return "C396"
        End Get
    End Property

    Public Property COD_ITEM() As String
    Public Property VL_ITEM() As String
    Public Property VL_DESC() As String
    Public Property NAT_BC_CRED() As String
    ''' <summary>
    ''' Each tax has its own CST, base, rate and value property; none is derived from another.
    ''' </summary>
    Public Property CST_PIS() As String
    Public Property VL_BC_PIS() As String
    Public Property ALIQ_PIS() As String
    Public Property VL_PIS() As String
    Public Property CST_COFINS() As String
    Public Property VL_BC_COFINS() As String
    Public Property ALIQ_COFINS() As String
    Public Property VL_COFINS() As String
    Public Property COD_CTA() As String
End Class
End Namespace
