' Holds one record with code "1600". Each of its ten data properties is a plain string, so amounts
' and the value in DT_RECOL keep whatever text the caller supplies.
Namespace Registros
<ComClass()>
Public Class Reg1600

#Region " Propriedades "

    ''' <summary>
    ''' The code is fixed and has no setter.
    ''' </summary>
    Public ReadOnly Property REG() As String
        Get
            Return "1600"
        End Get
    End Property
    Public Property PER_APUR_ANT As String
    Public Property NAT_CONT_REC As String
    Public Property VL_CONT_APUR As String
    Public Property VL_CRED_COFINS_DESC As String
    Public Property VL_CONT_DEV As String
    Public Property VL_OUT_DED As String
    Public Property VL_CONT_EXT As String
    Public Property VL_MUL As String
    Public Property VL_JUR As String
    Public Property DT_RECOL As String
#End Region


End Class
End Namespace
