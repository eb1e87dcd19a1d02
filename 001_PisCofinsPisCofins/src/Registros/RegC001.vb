' Holds the C001 record: a fixed REG code and one IND_MOV string, which is stored and returned
' unchanged and reads as Nothing until set.
Imports PisCofins.PisCofins.Utils

Namespace Registros
<Microsoft.VisualBasic.ComClass()> Public Class RegC001
    Public ReadOnly Property REG() As String
        Get
            Return "C001"
        End Get
    End Property
    Private privateIND_MOV As String
    Public Property IND_MOV() As String
        Set(ByVal value As String)
            privateIND_MOV = value
        End Set
        Get
            Return privateIND_MOV
        End Get
    End Property

End Class
End Namespace
