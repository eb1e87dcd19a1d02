' Exposes to COM a record whose REG is fixed at "0450", plus two free-text string fields with no
' checks.
Namespace Registros
<ComClass()> _
Public Class Reg0450

    Public ReadOnly Property REG As String
        Get
            REG = "0450"
        End Get
    End Property
    Public Property COD_INF As String
    Public Property TXT As String

End Class
End Namespace
