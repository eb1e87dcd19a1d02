' Holds one C111 record as string properties, exposed to COM through the ComClass attribute.
Imports System.Runtime.InteropServices
Namespace Registros
<ComClass()>
Public Class RegC111

    Public ReadOnly Property REG() As String
        Get
            Return "C111"
        End Get
    End Property
    Public Property NUM_PROC As String
    Public Property IND_PROC As String
End Class
End Namespace
