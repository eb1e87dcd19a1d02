' Holds one C198 record: a fixed REG code plus two string fields, stored unvalidated and exposed
' to COM.
Namespace Registros
<Microsoft.VisualBasic.ComClass()> Public Class RegC198
    Public ReadOnly Property REG() As String
        Get
            Return "C198"
        End Get
    End Property

    Public Property NUM_PROC() As String
    Public Property IND_PROC() As String
End Class
End Namespace
