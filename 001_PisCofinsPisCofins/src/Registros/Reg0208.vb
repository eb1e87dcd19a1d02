Namespace Registros
<ComClass()> _
Public Class Reg0208

    Public ReadOnly Property REG As String
        Get
            REG = "0208"
        End Get
    End Property
    ''' <summary>
    ''' COD_TAB, COD_GRU and MARCA_COM are independent Strings, and none is validated or derived
    ''' from another.
    ''' </summary>
    Public Property COD_TAB As String
    Public Property COD_GRU As String
    Public Property MARCA_COM As String

End Class
End Namespace
