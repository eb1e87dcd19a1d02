' Holds one record as plain string properties exposed to COM through the ComClass attribute. REG
' is fixed at "1101", and each other field keeps exactly the text a caller assigns, with no
' parsing, checking or formatting; unset fields stay Nothing.
Namespace Registros
''' <summary>
'''Pis/Cofins - Outras Operações com Direito a Crédito - Identificação do Documento Fiscal
''' </summary>
<ComClass()>
Public Class Reg1101

    ''' <summary>
    ''' Has only a getter and returns a literal, so every instance reports the same code and callers
    ''' cannot change it.
    ''' </summary>
    Public ReadOnly Property REG() As String
        Get
            Return "1101"
        End Get
    End Property

    Public Property COD_PART() As String
    Public Property COD_ITEM() As String
    Public Property COD_MOD() As String
    Public Property SER() As String
    Public Property SUB_SER() As String
    Public Property NUM_DOC() As String
    Public Property DT_OPER() As String
    Public Property CHV_NFE() As String
    Public Property VL_OPER() As String
    Public Property CFOP() As String
    Public Property NAT_BC_CRED() As String
    Public Property IND_ORIG_CRED() As String
    Public Property CST_PIS() As String
    Public Property VL_BC_PIS() As String
    Public Property ALIQ_PIS() As String
    Public Property VL_PIS() As String
    Public Property COD_CTA() As String
    Public Property COD_CCUS() As String
    Public Property DESC_COMPL() As String
    Public Property PER_ESCRIT() As String
    Public Property CNPJ() As String

End Class
End Namespace
