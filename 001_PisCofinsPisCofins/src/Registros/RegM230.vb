' Holds one M230 record; REG returns "M230", and CNPJ and the other fields are plain strings with
' no format check here.
Namespace Registros
<ComClass()> _
Public Class RegM230

    Public ReadOnly Property REG As String
        Get
            Return "M230"
        End Get
    End Property
    Public Property CNPJ As String
    Public Property VL_VEND As String
    Public Property VL_NAO_RECEB As String
    Public Property VL_CONT_DIF As String
    Public Property VL_CRED_DIF As String
    Public Property COD_CRED As String
End Class
End Namespace
