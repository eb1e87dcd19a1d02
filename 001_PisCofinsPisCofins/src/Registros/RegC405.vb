' Holds one C405 record as text fields under REG "C405", with C481 and C485 children kept in two
' separate lists.
Imports System.Runtime.InteropServices
Namespace Registros
<ComClass()> _
Public Class RegC405
    Public ReadOnly Property REG() As String
        Get
            Return "C405"
        End Get
    End Property
    Public Property DT_DOC() As String
    Public Property CRO() As String
    Public Property CRZ() As String
    Public Property NUM_COO_FIN() As String
    Public Property GT_FIN() As String
    Public Property VL_BRT() As String
    Public Property COD_ID() As String
    ''' <summary>
    ''' Starts empty with each instance, like C485 below; nothing links entries in one list to the
    ''' other.
    ''' </summary>
    Public Property C481() As New List(Of RegC481)
    Public Property C485() As New List(Of RegC485)

End Class
End Namespace
