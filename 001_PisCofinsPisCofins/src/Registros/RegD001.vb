' COM-visible D001 record holding just the fixed REG code and IND_MOV as a string.
Namespace Registros
<ComClass()> _
Public Class RegD001

#Region "Campos"
    Public ReadOnly Property REG() As String
        Get
            Return "D001"
        End Get
    End Property
    Public Property IND_MOV() As String
#End Region

End Class
End Namespace
