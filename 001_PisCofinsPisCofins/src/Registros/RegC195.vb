' Holds one C195 record as plain string fields, exposed to COM by the ComClass attribute; values
' are stored without parsing or validation.
Namespace Registros
<Microsoft.VisualBasic.ComClass()> Public Class RegC195
    ''' <summary>
    ''' Fixed record code, read-only, so callers cannot relabel the record.
    ''' </summary>
    Public ReadOnly Property REG() As String
        Get
            Return "C195"
        End Get
    End Property

    Public Property CNPJ_CPF_PART() As String
    Public Property CST_COFINS() As String
    Public Property CFOP() As String
    Public Property VL_ITEM() As String
    Public Property VL_DESC() As String
    Public Property VL_BC_COFINS() As String
    Public Property ALIQ_COFINS() As String
    Public Property QUANT_BC_COFINS() As String
    Public Property ALIQ_COFINS_QUANT() As String
    Public Property VL_COFINS() As String
    Public Property COD_CTA() As String

End Class

End Namespace
