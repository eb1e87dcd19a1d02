Namespace Registros
''' <summary>
''' ComClass exposes every public member to COM, so renaming a property here also renames what COM
''' clients call.
''' </summary>
<ComClass()> _
Public Class Reg0100

    Public ReadOnly Property REG As String
        Get
            ' Assigning to the property name sets the Get's return value, so REG always reads
            ' "0100".
            REG = "0100"
        End Get
    End Property
    Public Property NOME As String
    Public Property CPF As String
    Public Property CRC As String
    Public Property CNPJ As String
    Public Property CEP As String
    Public Property ENDERECO As String
    Public Property NUM As String
    Public Property COMPL As String
    Public Property BAIRRO As String
    Public Property FONE As String
    Public Property FAX As String
    Public Property EMAIL As String
    Public Property COD_MUN As String

End Class
End Namespace
