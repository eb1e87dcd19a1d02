' Holds one D200 record as string fields, stored as assigned without parsing or validation; unset
' ones stay Nothing.
Namespace Registros
''' <summary>
''' ComClass exposes the class and its properties to COM clients.
''' </summary>
<Microsoft.VisualBasic.ComClass()> Public Class RegD200

    Public ReadOnly Property REG() As String
        Get
            Return "D200"
        End Get
    End Property
    Public Property COD_MOD As String
    Public Property COD_SIT As String
    Public Property SER As String
    Public Property SUBSER As String
    Public Property NUM_DOC_INI As String
    Public Property NUM_DOC_FIN As String
    Public Property CFOP As String
    Public Property DT_REF As String
    Public Property VL_DOC As String
    Public Property VL_DESC As String
End Class
End Namespace
