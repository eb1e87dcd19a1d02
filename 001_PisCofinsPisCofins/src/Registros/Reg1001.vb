' Exposes to COM a record with fixed REG "1001" and a single string field.
Namespace Registros
<ComClass()> _
Public Class Reg1001

    Public ReadOnly Property REG As String
        Get
            REG = "1001"
        End Get
    End Property

    Public Property IND_MOV As String
End Class
End Namespace
