' Record fixed to code "F129" that holds NUM_PROC and IND_PROC as strings, matching the shape of
' the F111 record.
Namespace Registros
    <ComClass()>
    Public Class RegF129

        Public ReadOnly Property REG As String
            Get
                Return "F129"
            End Get
        End Property
        Public Property NUM_PROC                                    As String
        Public Property IND_PROC                                    As String

    End Class
End Namespace
