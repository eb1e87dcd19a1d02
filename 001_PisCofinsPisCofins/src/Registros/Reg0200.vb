Namespace Registros
<ComClass()> _
Public Class Reg0200

    Public ReadOnly Property REG As String
        Get
            REG = "0200"
        End Get
    End Property
    ''' <summary>
    ''' Codes and rates such as COD_NCM, TIPO_ITEM and ALIQ_ICMS are Strings stored as set, so their
    ''' formatting depends entirely on the code that fills them.
    ''' </summary>
    Public Property COD_ITEM As String
    Public Property DESCR_ITEM As String
    Public Property COD_BARRA As String
    Public Property COD_ANT_ITEM As String
    Public Property UNID_INV As String
    Public Property TIPO_ITEM As String
    Public Property COD_NCM As String
    Public Property EX_IPI As String
    Public Property COD_GEN As String
    Public Property COD_LST As String
    Public Property ALIQ_ICMS As String

End Class
End Namespace
