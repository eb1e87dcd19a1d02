' Holds one D201 record; every value, including VL_ITEM and ALIQ_PIS, is a string, so arithmetic
' needs a conversion first.
Namespace Registros
<Microsoft.VisualBasic.ComClass()> Public Class RegD201

    Public ReadOnly Property REG() As String
        Get
            Return "D201"
        End Get
    End Property
    Public Property CST_PIS As String
    Public Property VL_ITEM As String
    Public Property VL_BC_PIS As String
    Public Property ALIQ_PIS As String
    Public Property VL_PIS As String
    Public Property COD_CTA As String
End Class
End Namespace
