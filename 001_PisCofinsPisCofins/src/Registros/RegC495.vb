' Holds one C495 record as text under REG "C495", shaped like RegC491 with COFINS fields, and with
' CST_COFINS placed before COD_ITEM.
Imports System.Runtime.InteropServices
Namespace Registros
<ComClass()> _
Public Class RegC495
    Public ReadOnly Property REG() As String
        Get
            Return "C495"
        End Get
    End Property
    Public Property CST_COFINS() As String
    Public Property CFOP() As String
    Public Property COD_ITEM() As String
    Public Property VL_ITEM() As String
    Public Property VL_BC_COFINS() As String
    Public Property ALIQ_COFINS() As String
    Public Property QUANT_BC_COFINS() As String
    Public Property ALIQ_COFINS_QUANT() As String
    ''' <summary>
    ''' VL_COFINS is stored, not derived from VL_BC_COFINS and ALIQ_COFINS, and stays Nothing until
    ''' set.
    ''' </summary>
    Public Property VL_COFINS() As String
    Public Property COD_CTA() As String

End Class
End Namespace
