' COM-visible holder for one D100 record: the fixed REG code, its settable string fields, and two
' child lists of D101 and D105 records. The constructor creates both lists empty, so a caller can
' set fields and add children in any order. Nothing here links the children to the parent's values
' or checks that the two lists match.
Namespace Registros
<ComClass()> _
Public Class RegD100

#Region "Campos"
    Public ReadOnly Property REG() As String
        Get
            Return "D100"
        End Get
    End Property
    Public Property IND_OPER() As String
    Public Property IND_EMIT() As String
    Public Property COD_PART() As String
    Public Property COD_MOD() As String
    Public Property COD_SIT() As String
    Public Property SER() As String
    Public Property SUBSER() As String
    Public Property NUM_DOC() As String
    Public Property CHV_CTE() As String
    Public Property DT_DOC() As String
    Public Property DT_A_P() As String
    Public Property TP_CTe() As String
    Public Property CHV_CTE_REF() As String
    ''' <summary>
    ''' Amounts such as this are plain strings; nothing here parses or checks them.
    ''' </summary>
    Public Property VL_DOC() As String
    Public Property VL_DESC() As String
    Public Property IND_FRT() As String
    Public Property VL_SERV() As String
    Public Property VL_BC_ICMS() As String
    Public Property VL_ICMS() As String
    Public Property VL_NT() As String
    Public Property COD_INF() As String
    Public Property COD_CTA() As String
    Public Property COD_FILIAL() As String
    Public Property D101() As List(Of RegD101)

    Public Property D105() As List(Of RegD105)
#End Region

    Public Sub New()
        D101 = New List(Of RegD101)
        D105 = New List(Of RegD105)
    End Sub

End Class
End Namespace
