Namespace Registros
<ComClass()> _
Public Class Reg0111

    Public ReadOnly Property REG As String
        Get
            REG = "0111"
        End Get
    End Property
    ''' <summary>
    ''' The four partial amounts and REC_BRU_TOTAL are stored independently, and nothing here checks
    ''' that they add up.
    ''' </summary>
    Public Property REC_BRU_NCUM_TRIB_MI As String
    Public Property REC_BRU_NCUM_NT_MI As String
    Public Property REC_BRU_NCUM_EXP As String
    Public Property REC_BRU_CUM As String
    Public Property REC_BRU_TOTAL As String

End Class
End Namespace
