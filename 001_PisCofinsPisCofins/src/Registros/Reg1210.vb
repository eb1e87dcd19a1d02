' COM-visible record holder whose REG always returns "1210"; every field is an unvalidated string.
Namespace Registros
<ComClass()>
Public Class Reg1210

    Public ReadOnly Property REG() As String
        Get
            Return "1210"
        End Get
    End Property

    Public Property CNPJ() As String
    Public Property CST_PIS() As String
    Public Property COD_PART() As String
    Public Property DT_OPER() As String
    ''' <summary>
    ''' Stored as String like the other amounts, so callers must convert before doing arithmetic.
    ''' </summary>
    Public Property VL_OPER() As String
    Public Property VL_BC_PIS() As String
    Public Property ALIQ_PIS() As String
    Public Property VL_PIS() As String
    Public Property COD_CTA() As String
    Public Property DESC_COMPL() As String

End Class
End Namespace
