' Record fixed to code "D609" that holds two unvalidated string fields, NUM_PROC and IND_PROC.
Namespace Registros
    ''' <summary>
    ''' ComClass makes the class visible to COM callers.
    ''' </summary>
    <ComClass()>
    Public Class RegD609

        Public ReadOnly Property REG As String
            Get
                Return "D609"
            End Get
        End Property
        Public Property NUM_PROC                                    As String
        Public Property IND_PROC                                    As String

    End Class
End Namespace
