' Holds one C380 record as COM-visible string properties, with REG fixed to C380; dates, document
' numbers and amounts are all stored as unparsed text.
Namespace Registros
<Microsoft.VisualBasic.ComClass()> Public Class RegC380
    Public ReadOnly Property REG() As String
        Get
            Return "C380"
        End Get
    End Property

    Public Property COD_MOD() As String
    Public Property DT_DOC_INI() As String
    Public Property DT_DOC_FIN() As String
    Public Property NUM_DOC_INI() As String
    Public Property NUM_DOC_FIN() As String
    Public Property VL_DOC() As String
    Public Property VL_DOC_CANC() As String
End Class
End Namespace
