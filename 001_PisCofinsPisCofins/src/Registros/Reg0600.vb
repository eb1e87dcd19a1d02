' Exposes to COM a record whose read-only REG returns "0600", with three unchecked string fields.
Namespace Registros
<ComClass()> _
Public Class Reg0600

    Public ReadOnly Property REG As String
        Get
            REG = "0600"
        End Get
    End Property
    Public Property DT_ALT As String
    Public Property COD_CCUS As String
    Public Property CCUS As String
End Class
End Namespace
