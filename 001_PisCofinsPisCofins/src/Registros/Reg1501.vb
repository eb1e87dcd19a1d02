' Holds one record with code "1501" as twenty-one settable string properties plus a fixed code.
' Values are stored exactly as given, with no checks on format, length or presence, so a property
' that is never set stays Nothing.
Namespace Registros
''' <summary>
''' ComClass exposes the public properties to COM clients as well as to .NET code.
''' </summary>
<ComClass()>
Public Class Reg1501

#Region " Propriedades "

    Public ReadOnly Property REG() As String
        Get
            Return "1501"
        End Get
    End Property
    Public Property COD_PART As String
    Public Property COD_ITEM As String
    Public Property COD_MOD As String
    Public Property SER As String
    Public Property SUB_SER As String
    Public Property NUM_DOC As String
    Public Property DT_OPER As String
    Public Property CHV_NFE As String
    Public Property VL_OPER As String
    Public Property CFOP As String
    Public Property NAT_BC_CRED As String
    Public Property IND_ORIG_CRED As String
    Public Property CST_COFINS As String
    Public Property VL_BC_COFINS As String
    Public Property ALIQ_COFINS As String
    Public Property VL_COFINS As String
    Public Property COD_CTA As String
    Public Property COD_CCUS As String
    Public Property DESC_COMPL As String
    Public Property PER_ESCRIT As String
    Public Property CNPJ As String
#End Region


End Class
End Namespace
