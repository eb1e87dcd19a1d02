' Holds one C120 record as a fixed REG code plus five settable string properties, with no checks,
' exposed to COM.
Imports System.Runtime.InteropServices
Namespace Registros
<ComClass()>
Public Class RegC120

    Public ReadOnly Property REG() As String
        Get
            Return "C120"
        End Get
    End Property
    Public Property COD_DOC_IMP As String
    Public Property NUM_DOC_IMP As String
    Public Property VL_PIS_IMP As String
    Public Property VL_COFINS_IMP As String
    Public Property NUM_ACDRAW As String
End Class
End Namespace
