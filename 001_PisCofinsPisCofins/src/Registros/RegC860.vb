' COM-visible holder for one C860 record: a fixed REG code, settable string fields and its nested
' C870 records.
Namespace Registros
<ComClass()> _
Public Class RegC860

#Region "Campos"
    Public ReadOnly Property REG() As String
        Get
            Return "C860"
        End Get
    End Property
    Public Property COD_MOD() As String
    Public Property NR_SAT() As String
    Public Property DT_DOC() As String
    Public Property DOC_INI() As String
    Public Property DOC_FIM() As String
    Public Property COD_ID() As String
    Public Property C870() As List(Of RegC870)
#End Region
    Public Sub New()
        ' Starts empty so children can be added without first checking for Nothing.
        C870 = New List(Of RegC870)
    End Sub

End Class
End Namespace
