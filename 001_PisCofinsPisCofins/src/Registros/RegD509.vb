' COM-visible record with two string fields whose read-only REG always returns D509.
Namespace Registros

    <ComClass()>
    Public Class RegD509

        Public ReadOnly Property REG() As String
            Get
                REG = "D509"
            End Get
        End Property

        Public Property NUM_PROC() As String
        Public Property IND_PROC() As String

    End Class
End Namespace
