' Record fixed to code "F111" with the same two string fields, NUM_PROC and IND_PROC, as the D609
' and F129 records.
Namespace Registros
    <ComClass()>
    Public Class RegF111

        Public ReadOnly Property REG As String
            Get
                Return "F111"
            End Get
        End Property
        Public Property NUM_PROC                                    As String
        Public Property IND_PROC                                    As String

    End Class
End Namespace
