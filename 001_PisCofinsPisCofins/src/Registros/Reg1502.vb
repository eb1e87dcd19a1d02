' Holds a record with code "1502" and three string values, stored unchecked.
Namespace Registros
<ComClass()>
Public Class Reg1502
    ''' <summary>
    ''' Always returns "1502".
    ''' </summary>
    Public ReadOnly Property REG() As String
        Get
            Return "1502"
        End Get
    End Property
    Public Property VL_CRED_COFINS_TRIB_MI() As String
    Public Property VL_CRED_COFINS_NT_MI() As String
    Public Property VL_CRED_COFINS_EXP() As String
End Class
End Namespace
