' Record fixed to code "F010" carrying CNPJ and COD_FILIAL as plain strings; neither is formatted
' or validated here.
Namespace Registros
    <ComClass()>
    Public Class RegF010

        Public ReadOnly Property REG As String
            Get
                Return "F010"
            End Get
        End Property
        Public Property CNPJ                                        As String
        Public Property COD_FILIAL                                  As String

    End Class
End Namespace
