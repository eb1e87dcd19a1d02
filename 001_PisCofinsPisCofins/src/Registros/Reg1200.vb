' COM-visible record holder whose REG always returns "1200"; amounts and dates are stored as
' unvalidated strings.
Namespace Registros
<ComClass()>
Public Class Reg1200
    Public ReadOnly Property REG() As String
        Get
            Return "1200"
        End Get
    End Property


    Public Property PER_APUR_ANT() As String
    Public Property NAT_CONT_REC() As String
    Public Property VL_CONT_APUR() As String
    Public Property VL_CRED_PIS_DESC() As String
    Public Property VL_CONT_DEV() As String
    Public Property VL_OUT_DED() As String
    Public Property VL_CONT_EXT() As String
    Public Property VL_MUL() As String
    Public Property VL_JUR() As String
    ''' <summary>
    ''' Kept as text, so any date format must be applied by the caller.
    ''' </summary>
    Public Property DT_RECOL() As String

End Class
End Namespace
