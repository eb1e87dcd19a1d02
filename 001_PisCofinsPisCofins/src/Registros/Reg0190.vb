Namespace Registros
<ComClass()> _
Public Class Reg0190

    Public ReadOnly Property REG As String
        Get
            REG = "0190"
        End Get
    End Property
    ''' <summary>
    ''' UNID and DESCR are free text, and nothing here limits their length or content.
    ''' </summary>
    Public Property UNID As String
    Public Property DESCR As String

End Class
End Namespace
