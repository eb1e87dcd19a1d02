' Holds one C490 record under REG "C490" as text; DT_DOC_INI and DT_DOC_FIN are not checked for
' order or format.
Imports System.Runtime.InteropServices
Namespace Registros
<ComClass()> _
Public Class RegC490
    Public ReadOnly Property REG As String
        Get
            Return "C490"
        End Get
    End Property
    Public Property DT_DOC_INI() As String
    Public Property DT_DOC_FIN() As String
    Public Property COD_MOD() As String

End Class
End Namespace
