Namespace Registros
<ComClass()> _
Public Class Reg0110

    Public ReadOnly Property REG As String
        Get
            REG = "0110"
        End Get
    End Property
    ''' <summary>
    ''' Each field is a String auto-property that starts as Nothing and keeps whatever text is set,
    ''' unchecked.
    ''' </summary>
    Public Property COD_INC_TRIB As String
    Public Property IND_APRO_CRED As String
    Public Property COD_TIPO_CONT As String
    Public Property IND_REG_CUM As String
    Public Property COD_VERSAO As String

End Class
End Namespace
