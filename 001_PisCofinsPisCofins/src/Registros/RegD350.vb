' Holds one D350 record as strings; unlike RegD300, each tax group carries QUANT_BC and
' ALIQ_..._QUANT fields beside VL_BC and ALIQ, and nothing here checks which of them are set.
Namespace Registros
<Microsoft.VisualBasic.ComClass()> Public Class RegD350

    Public ReadOnly Property REG() As String
        Get
            Return "D350"
        End Get
    End Property
    Public Property COD_MOD As String
    Public Property ECF_MOD As String
    Public Property ECF_FAB As String
    Public Property DT_DOC As String
    Public Property CRO As String
    Public Property CRZ As String
    Public Property NUM_COO_FIN As String
    Public Property GT_FIN As String
    Public Property VL_BRT As String
    ''' <summary>
    ''' The PIS group runs from CST_PIS to VL_PIS, and the COFINS group mirrors it field for field.
    ''' </summary>
    Public Property CST_PIS As String
    Public Property VL_BC_PIS As String
    Public Property ALIQ_PIS As String
    Public Property QUANT_BC_PIS As String
    Public Property ALIQ_PIS_QUANT As String
    Public Property VL_PIS As String
    Public Property CST_COFINS As String
    Public Property VL_BC_COFINS As String
    Public Property ALIQ_COFINS As String
    Public Property QUANT_BC_COFINS As String
    Public Property ALIQ_COFINS_QUANT As String
    Public Property VL_COFINS As String
    ''' <summary>
    ''' One COD_CTA follows both groups.
    ''' </summary>
    Public Property COD_CTA As String
End Class
End Namespace
