' Holds one D205 record, laid out like RegD201 with COFINS fields in place of PIS ones; all values
' are plain strings.
Namespace Registros
<Microsoft.VisualBasic.ComClass()> Public Class RegD205

    Public ReadOnly Property REG() As String
        Get
            Return "D205"
        End Get
    End Property
    Public Property CST_COFINS As String
    Public Property VL_ITEM As String
    Public Property VL_BC_COFINS As String
    Public Property ALIQ_COFINS As String
    Public Property VL_COFINS As String
    Public Property COD_CTA As String
End Class
End Namespace
