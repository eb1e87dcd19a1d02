' Holds one C491 record as text under REG "C491"; compared with RegC481 it adds CFOP and has no
' DT_DOC or COD_ID.
Imports System.Runtime.InteropServices
Namespace Registros
<ComClass()> _
Public Class RegC491
    Public ReadOnly Property REG() As String
        Get
            Return "C491"
        End Get
    End Property
    Public Property COD_ITEM() As String
    Public Property CST_PIS() As String
    Public Property CFOP() As String
    Public Property VL_ITEM() As String
    Public Property VL_BC_PIS() As String
    Public Property ALIQ_PIS() As String
    Public Property QUANT_BC_PIS() As String
    Public Property ALIQ_PIS_QUANT() As String
    ''' <summary>
    ''' VL_PIS is stored, not derived from VL_BC_PIS and ALIQ_PIS, and stays Nothing until set.
    ''' </summary>
    Public Property VL_PIS() As String
    Public Property COD_CTA() As String

End Class
End Namespace
