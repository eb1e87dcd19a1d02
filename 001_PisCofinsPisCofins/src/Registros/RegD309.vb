' Holds a D309 record with the same two string fields as RegD209.
Namespace Registros
<Microsoft.VisualBasic.ComClass()> Public Class RegD309

    Public ReadOnly Property REG() As String
        Get
            Return "D309"
        End Get
    End Property
    Public Property NUM_PROC As String
    Public Property IND_PROC As String
End Class
End Namespace
