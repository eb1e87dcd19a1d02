' COM-visible D101 record with a fixed REG code and string values only; unlike D105 it carries the
' PIS fields, and D100 keeps these in its D101 list.
Namespace Registros
<ComClass()> _
Public Class RegD101
#Region "Campos"
    Public ReadOnly Property REG() As String
        Get
            Return "D101"
        End Get
    End Property
    Public Property IND_NAT_FRT() As String
    Public Property VL_ITEM() As String
    Public Property CST_PIS() As String
    Public Property NAT_BC_CRED() As String
    Public Property VL_BC_PIS() As String
    Public Property ALIQ_PIS() As String
    Public Property VL_PIS() As String
    Public Property COD_CTA() As String
#End Region

End Class
End Namespace
