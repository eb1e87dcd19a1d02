' Holds one record of type 1700 as a COM-visible object whose REG code is fixed and whose values
' are all kept as strings.
Namespace Registros
<ComClass()>
Public Class Reg1700
    Public ReadOnly Property REG As String
        Get
            Return "1700"
        End Get
    End Property
    Public Property IND_NAT_RET As String
    Public Property PR_REC_RET As String
    Public Property VL_RET_APU As String
    Public Property VL_RET_DED As String
    Public Property VL_RET_PER As String
    Public Property VL_RET_DCOMP As String
    Public Property SLD_RET As String
End Class
End Namespace
