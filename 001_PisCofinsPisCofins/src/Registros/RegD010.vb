' COM-visible D010 record: a fixed REG code plus three settable string values, with no child
' records.
Namespace Registros
<ComClass()> _
Public Class RegD010

#Region "Campos"
    Public ReadOnly Property REG() As String
        Get
            Return "D010"
        End Get
    End Property
    Public Property CNPJ() As String
    Public Property IND_ESCRI() As String
    Public Property COD_FILIAL() As String
#End Region

End Class
End Namespace
