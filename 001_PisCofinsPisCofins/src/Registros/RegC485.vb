' Holds one C485 record as text fields under REG "C485", shaped like RegC481 with COFINS fields in
' place of PIS ones; values are neither parsed nor checked.
Imports System.Runtime.InteropServices
Namespace Registros
<ComClass()> _
Public Class RegC485
    ''' <summary>
    ''' As in RegC481, the instance has no parent link, so this is its only date.
    ''' </summary>
    Public Property DT_DOC As String
    Public ReadOnly Property REG() As String
        Get
            Return "C485"
        End Get
    End Property
    Public Property CST_COFINS() As String
    Public Property COD_ITEM() As String
    Public Property VL_ITEM() As String
    Public Property VL_BC_COFINS() As String
    Public Property ALIQ_COFINS() As String
    Public Property QUANT_BC_COFINS() As String
    Public Property ALIQ_COFINS_QUANT() As String
    Public Property VL_COFINS() As String
    Public Property COD_CTA() As String
    Public Property COD_ID() As String

End Class
End Namespace
