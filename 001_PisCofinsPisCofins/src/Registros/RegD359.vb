' COM-visible record with two string fields, always reporting the fixed code D359 through REG.
Namespace Registros

    <ComClass()>
    Public Class RegD359

        Public ReadOnly Property REG() As String
            Get
                REG = "D359"
            End Get
        End Property

        Public Property NUM_PROC() As String
        Public Property IND_PROC() As String

    End Class
End Namespace
