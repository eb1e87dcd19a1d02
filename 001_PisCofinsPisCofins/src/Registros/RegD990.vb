' Record fixed to code "D990" with a single string field, QTD_LIN_D, stored exactly as assigned.
Namespace Registros
    <ComClass()>
    Public Class RegD990

        Public ReadOnly Property REG As String
            Get
                Return "D990"
            End Get
        End Property
        Public Property QTD_LIN_D                                   As String

    End Class
End Namespace
