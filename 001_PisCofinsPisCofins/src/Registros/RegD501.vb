' COM-visible child record stored in RegD500's D501 list; REG always returns D501 and every other
' field is a plain, unvalidated string.
Namespace Registros

    <ComClass()>
    Public Class RegD501

        Public ReadOnly Property REG() As String
            Get
                REG = "D501"
            End Get
        End Property

        Public Property CST_PIS() As String
        Public Property VL_ITEM() As String
        Public Property NAT_BC_CRED() As String
        Public Property VL_BC_PIS() As String
        Public Property ALIQ_PIS() As String
        Public Property VL_PIS() As String
        Public Property COD_CTA() As String

    End Class
End Namespace
