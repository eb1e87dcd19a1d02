Namespace Registros
<ComClass()> _
Public Class Reg0206

    Public ReadOnly Property REG As String
        Get
            REG = "0206"
        End Get
    End Property
    ''' <summary>
    ''' This is the only data field, and it is stored as set, with no check.
    ''' </summary>
    Public Property COD_COMB As String

End Class
End Namespace
