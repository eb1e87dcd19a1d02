' Holds one C400 record as text fields, with REG fixed to "C400" and its C405 children kept in a
' list.
Imports System.Runtime.InteropServices
Namespace Registros
<ComClass()> _
Public Class RegC400
    Public ReadOnly Property REG() As String
        Get
            Return "C400"
        End Get
    End Property
    Public Property COD_MOD As String
    Public Property ECF_MOD As String
    Public Property ECF_FAB As String
    Public Property ECF_CX As String
    Public Property COD_ID As String
    ''' <summary>
    ''' Created empty with each instance, so children can be added without a null check.
    ''' </summary>
    Public Property C405 As New List(Of RegC405)

End Class
End Namespace
