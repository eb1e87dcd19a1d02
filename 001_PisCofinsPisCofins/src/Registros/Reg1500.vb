' Holds one record with code "1500" as string properties that callers set and read. The class does
' no parsing, validation or formatting, so any conversion of numbers or dates happens wherever
' these values are produced or consumed.
Namespace Registros
<ComClass()>
Public Class Reg1500

#Region " Propriedades "

    ''' <summary>
    ''' There is no setter and the value is fixed, so every instance reports "1500" whatever its
    ''' other properties hold.
    ''' </summary>
    Public ReadOnly Property REG() As String
        Get
            Return "1500"
        End Get
    End Property
    Public Property PER_APU_CRED As String
    Public Property ORIG_CRED As String
    Public Property CNPJ_SUC As String
    Public Property COD_CRED As String
    Public Property VL_CRED_APU As String
    Public Property VL_CRED_EXT_APU As String
    Public Property VL_TOT_CRED_APU As String
    Public Property VL_CRED_DESC_PA_ANT As String
    Public Property VL_CRED_PER_PA_ANT As String
    Public Property VL_CRED_DCOMP_PA_ANT As String
    Public Property SD_CRED_DISP_EFD As String
    Public Property VL_CRED_DESC_EFD As String
    Public Property VL_CRED_PER_EFD As String
    Public Property VL_CRED_DCOMP_EFD As String
    Public Property VL_CRED_TRANS As String
    Public Property VL_CRED_OUT As String
    Public Property SLD_CRED_FIM As String
#End Region


End Class
End Namespace
