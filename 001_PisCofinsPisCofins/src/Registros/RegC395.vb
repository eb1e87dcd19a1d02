' Holds one C395 record as COM-visible string properties; DT_DOC and VL_DOC are plain text, with
' any date or number format left to the caller.
Namespace Registros
<Microsoft.VisualBasic.ComClass()> Public Class RegC395
    Public ReadOnly Property REG() As String
        Get
            Return "C395"
        End Get
    End Property

    Public Property COD_MOD() As String
    Public Property COD_PART() As String
    Public Property SER() As String
    Public Property SUB_SER() As String
    Public Property NUM_DOC() As String
    Public Property DT_DOC() As String
    Public Property VL_DOC() As String
End Class
End Namespace
