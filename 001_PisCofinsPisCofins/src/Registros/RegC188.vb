' Holds one C188 record. It has a fixed REG of C188 and two text fields, NUM_PROC and IND_PROC,
' stored as assigned without checks.
Namespace Registros
<ComClass()>
Public Class RegC188

    Public ReadOnly Property REG As String
        Get
            Return "C188"
        End Get
    End Property

    Private privateNUM_PROC As String
    Public Property NUM_PROC As String
        Get
            Return privateNUM_PROC
        End Get

        Set(ByVal Value As String)
            privateNUM_PROC = Value
        End Set
    End Property

    ''' <summary>
    ''' IND_PROC is plain text. No set of allowed values is enforced here.
    ''' </summary>
    Private privateIND_PROC As String
    Public Property IND_PROC As String
        Get
            Return privateIND_PROC
        End Get

        Set(ByVal Value As String)
            privateIND_PROC = Value
        End Set
    End Property

End Class
End Namespace
