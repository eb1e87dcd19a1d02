Namespace Registros
<ComClass()> _
Public Class Reg0150

    Public ReadOnly Property REG As String
        Get
            REG = "0150"
        End Get
    End Property
    ''' <summary>
    ''' COD_PART is only a String here, and nothing in this class keeps it unique; CNPJ and CPF can
    ''' both be set or both left Nothing.
    ''' </summary>
    Public Property COD_PART As String
    Public Property NOME As String
    Public Property COD_PAIS As String
    Public Property CNPJ As String
    Public Property CPF As String
    Public Property IE As String
    Public Property COD_MUN As String
    Public Property SUFRAMA As String
    Public Property ENDERECO As String
    Public Property NUM As String
    Public Property COMPL As String
    Public Property BAIRRO As String

End Class
End Namespace
