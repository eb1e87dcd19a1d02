' Holds one C199 record as COM-visible string properties; amounts such as VL_PIS_IMP and
' VL_COFINS_IMP are kept as text, not numbers.
Namespace Registros
<Microsoft.VisualBasic.ComClass()> Public Class RegC199
    Public ReadOnly Property REG() As String
        Get
            Return "C199"
        End Get
    End Property

    Public Property COD_DOC_IMP() As String
    Public Property NUM_DOC_IMP() As String
    Public Property VL_PIS_IMP() As String
    Public Property VL_COFINS_IMP() As String
    Public Property NUM_ACDRAW() As String
End Class
End Namespace
