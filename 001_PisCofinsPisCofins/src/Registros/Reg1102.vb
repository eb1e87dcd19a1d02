' COM-visible holder for three string values; REG always returns "1102" and nothing is validated.
Namespace Registros
<ComClass()>
Public Class Reg1102
    Public ReadOnly Property REG() As String
        Get
            Return "1102"
        End Get
    End Property

    Public Property VL_CRED_PIS_TRIB_MI() As String
    Public Property VL_CRED_PIS_NT_MI() As String
    Public Property VL_CRED_PIS_EXP() As String

End Class

End Namespace
