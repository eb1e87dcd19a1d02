' Exposes to COM a record with fixed REG "1020" and three unchecked string fields.
Namespace Registros
<ComClass()> _
Public Class Reg1020

    Public ReadOnly Property REG As String
        Get
            REG = "1020"
        End Get
    End Property
    Public Property NUM_PROC As String
    Public Property IND_NAT_ACAO As String
    Public Property DT_DEC_ADM As String
End Class
End Namespace
