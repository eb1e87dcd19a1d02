Namespace Registros
<ComClass()> _
Public Class Reg0140

    Public ReadOnly Property REG As String
        Get
            REG = "0140"
        End Get
    End Property
    ''' <summary>
    ''' Every field is plain text stored as set, so COD_EST, CNPJ and the other codes get no format
    ''' or length check here.
    ''' </summary>
    Public Property COD_EST As String
    Public Property NOME As String
    Public Property CNPJ As String
    Public Property UF As String
    Public Property IE As String
    Public Property COD_MUN As String
    Public Property IM As String
    Public Property SUFRAMA As String

End Class
End Namespace
