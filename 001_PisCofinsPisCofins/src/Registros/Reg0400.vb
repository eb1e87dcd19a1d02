' Models one record, exposed to COM, whose read-only REG always returns "0400" and whose two
' string fields are set freely.
Namespace Registros
<ComClass()> _
Public Class Reg0400

    Public ReadOnly Property REG As String
        Get
            REG = "0400"
        End Get
    End Property
    Public Property COD_NAT As String
    Public Property DESCR_NAT As String

End Class
End Namespace
