' Holds one C175 record as a COM-visible object with a constant REG code, a CodNf property and
' string fields. Nothing is computed or checked here.
Imports System.Runtime.InteropServices

Namespace Registros
<ComClass()>
Public Class RegC175

    ''' <summary>
    ''' CodNf is not among the fields that follow REG. It is a plain settable string that starts as
    ''' Nothing.
    ''' </summary>
    Public Property CodNf() As String
    Public ReadOnly Property REG() As String
        Get
            Return "C175"
        End Get
    End Property
    Public Property CFOP As String
    Public Property VL_OPR As String
    Public Property VL_DESC As String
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
    Public Property COD_CTA As String
    Public Property INFO_COMPL As String

End Class
End Namespace
