' Models a COM-visible record with fixed REG "1100" carrying eighteen string properties, with no
' arithmetic or validation among them.
Namespace Registros
<ComClass()> _
Public Class Reg1100

    Public ReadOnly Property REG As String
        Get
            REG = "1100"
        End Get
    End Property

    Public Property PER_APU_CRED As String
    Public Property ORIG_CRED As String
    Public Property CNPJ_SUC As String
    Public Property COD_CRED As String
    Public Property VL_CRED_APU As String
    Public Property VL_CRED_EXT_APU As String
    Public Property CHC_EMB As String
    ''' <summary>
    ''' Totals such as this one and the final balance are returned exactly as assigned, because the
    ''' class derives none of them from the other fields.
    ''' </summary>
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
End Class
End Namespace
