' Holds one C481 record as text fields under REG "C481"; values are neither parsed nor checked, so
' amounts, rates and quantities keep whatever text is set.
Imports System.Runtime.InteropServices
Namespace Registros
<ComClass()> _
Public Class RegC481
    ''' <summary>
    ''' The class holds no link to a parent RegC405, so this is the only date a C481 instance
    ''' carries.
    ''' </summary>
    Public Property DT_DOC As String
    Public ReadOnly Property REG() As String
        Get
            Return "C481"
        End Get
    End Property
    Public Property CST_PIS() As String
    Public Property COD_ITEM() As String
    Public Property VL_ITEM() As String
    Public Property VL_BC_PIS() As String
    Public Property ALIQ_PIS() As String
    Public Property QUANT_BC_PIS() As String
    Public Property ALIQ_PIS_QUANT() As String
    Public Property VL_PIS() As String
    Public Property COD_CTA() As String
    Public Property COD_ID() As String

End Class
End Namespace
