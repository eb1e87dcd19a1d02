' COM-visible child record kept in RegD500's D505 list, with the same layout as RegD501 but COFINS
' fields; REG always returns D505 and all values are unvalidated strings.
Namespace Registros

    <ComClass()>
    Public Class RegD505

        Public ReadOnly Property REG() As String
            Get
                REG = "D505"
            End Get
        End Property

        Public Property CST_COFINS() As String
        Public Property VL_ITEM() As String
        Public Property NAT_BC_CRED() As String
        Public Property VL_BC_COFINS() As String
        Public Property ALIQ_COFINS() As String
        Public Property VL_COFINS() As String
        Public Property COD_CTA() As String

    End Class
End Namespace
