' COM-visible holder for one C870 record with no child records; REG returns the fixed code and
' cannot be set.
Namespace Registros
<ComClass()> _
Public Class RegC870
#Region "Campos"
    Public ReadOnly Property REG() As String
        Get
            Return "C870"
        End Get
    End Property
    Public Property COD_ITEM() As String
    Public Property CFOP() As String
    ''' <summary>
    ''' Amounts are kept as strings, so their decimal format is left to whoever fills and writes
    ''' them.
    ''' </summary>
    Public Property VL_ITEM() As String
    Public Property VL_DESC() As String
    Public Property CST_PIS() As String
    Public Property VL_BC_PIS() As String
    Public Property ALIQ_PIS() As String
    Public Property VL_PIS() As String
    Public Property CST_COFINS() As String
    Public Property VL_BC_COFINS() As String
    Public Property ALIQ_COFINS() As String
    Public Property VL_COFINS() As String
    Public Property COD_CTA() As String
#End Region

End Class
End Namespace
