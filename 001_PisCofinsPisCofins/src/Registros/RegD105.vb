' COM-visible D105 record holding the COFINS counterparts of the D101 values, all as strings, with
' a fixed REG code; instances live in the D105 list of D100.
Namespace Registros
<ComClass()> _
Public Class RegD105

#Region "Campos"
    Public ReadOnly Property REG() As String
        Get
            Return "D105"
        End Get
    End Property
    Public Property IND_NAT_FRT() As String
    Public Property CST_COFINS() As String
    Public Property NAT_BC_CRED() As String
    Public Property VL_ITEM() As String
    Public Property VL_BC_COFINS() As String
    Public Property ALIQ_COFINS() As String
    Public Property VL_COFINS() As String
    Public Property COD_CTA() As String
#End Region

End Class
End Namespace
