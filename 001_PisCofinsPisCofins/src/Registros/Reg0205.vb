Namespace Registros
<ComClass()> _
Public Class Reg0205

    Public ReadOnly Property REG As String
        Get
            REG = "0205"
        End Get
    End Property
    Public Property DESCR_ANT_ITEM As String
    ''' <summary>
    ''' DT_INI and DT_FIM are Strings, and nothing here parses them or checks that DT_INI comes
    ''' before DT_FIM.
    ''' </summary>
    Public Property DT_INI As String
    Public Property DT_FIM As String
    Public Property COD_ANT_ITEM As String

End Class
End Namespace
