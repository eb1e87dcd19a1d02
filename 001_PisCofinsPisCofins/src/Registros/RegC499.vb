' Holds one C499 record under REG "C499", shaped like RegC489, with NUM_PROC and IND_PROC kept as
' unchecked text.
Imports System.Runtime.InteropServices
Namespace Registros
<ComClass()> _
Public Class RegC499

    Public ReadOnly Property REG() As String
        Get
            Return "C499"
        End Get
    End Property
    Public Property NUM_PROC() As String
    Public Property IND_PROC() As String

End Class
End Namespace
