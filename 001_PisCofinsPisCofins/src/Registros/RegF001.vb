' Record fixed to code "F001" whose only settable value, IND_MOV, is an unchecked string.
Namespace Registros
    <ComClass()>
    Public Class RegF001

        Public ReadOnly Property REG As String
            Get
                Return "F001"
            End Get
        End Property
        Public Property IND_MOV                                     As String

    End Class
End Namespace
