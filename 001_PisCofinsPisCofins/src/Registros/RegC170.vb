' Holds one C170 record as a COM-visible object. It has a constant REG code, an extra CodNf
' property and one settable string property per record field. Amounts, rates and quantities are
' kept as text and are never parsed, so their formatting is up to the code that fills or reads
' them.
Imports System.Runtime.InteropServices


Namespace Registros
<ComClass()>
Public Class RegC170

    ''' <summary>
    ''' CodNf sits apart from the record fields that follow REG. Like the others, it is a settable
    ''' string that starts as Nothing.
    ''' </summary>
    Public Property CodNf() As String

    ''' <summary>
    ''' REG is read-only and constant, so the record code always matches the class.
    ''' </summary>
    Public ReadOnly Property REG() As String
        Get
            Return "C170"
        End Get
    End Property
    Public Property NUM_ITEM As String
    Public Property COD_ITEM As String
    Public Property DESCR_COMPL As String
    Public Property QTD As String
    Public Property UNID As String
    Public Property VL_ITEM As String
    Public Property VL_DESC As String
    Public Property IND_MOV As String
    Public Property CST_ICMS As String
    Public Property CFOP As String
    Public Property COD_NAT As String
    Public Property VL_BC_ICMS As String
    Public Property ALIQ_ICMS As String
    Public Property VL_ICMS As String
    Public Property VL_BC_ICMS_ST As String
    Public Property ALIQ_ST As String
    Public Property VL_ICMS_ST As String
    Public Property IND_APUR As String
    Public Property CST_IPI As String
    Public Property COD_ENQ As String
    Public Property VL_BC_IPI As String
    Public Property ALIQ_IPI As String
    Public Property VL_IPI As String
    Public Property CST_PIS As String
    Public Property ALIQ_PIS As String
    Public Property VL_BC_PIS As String
    Public Property QUANT_BC_PIS As String
    Public Property ALIQ_PIS_QUANT As String
    Public Property VL_PIS As String
    Public Property CST_COFINS As String
    Public Property VL_BC_COFINS As String
    Public Property ALIQ_COFINS As String
    Public Property QUANT_BC_COFINS As String
    Public Property ALIQ_COFINS_QUANT As String
    Public Property VL_COFINS As String
    Public Property COD_CTA As String
End Class
End Namespace
