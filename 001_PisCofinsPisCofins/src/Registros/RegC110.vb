Imports System.Runtime.InteropServices

Namespace Registros
''' <summary>
''' ComClass exposes this class to COM, which requires the public parameterless constructor below.
''' </summary>
<ComClass()>
Public Class RegC110
    Public Property CodNf() As String
    ''' <summary>
    ''' Fixed and read-only, so every instance reports "C110".
    ''' </summary>
    Public ReadOnly Property REG() As String
        Get
            Return "C110"
        End Get
    End Property
    Public Property COD_INF() As String
    Public Property TXT_COMPL() As String
    Public Sub New()
    End Sub
End Class
End Namespace
