' Holds one D300 record as strings, combining the RegD200 fields except COD_SIT with PIS and
' COFINS fields like those RegD201 and RegD205 hold separately.
Namespace Registros
<Microsoft.VisualBasic.ComClass()> Public Class RegD300

    Public ReadOnly Property REG() As String
        Get
            Return "D300"
        End Get
    End Property
    Public Property COD_MOD As String
    Public Property SER As String
    Public Property SUBSER As String
    Public Property NUM_DOC_INI As String
    Public Property NUM_DOC_FIN As String
    Public Property CFOP As String
    Public Property DT_REF As String
    Public Property VL_DOC As String
    Public Property VL_DESC As String
    ''' <summary>
    ''' No VL_ITEM precedes these, unlike RegD201.
    ''' </summary>
    Public Property CST_PIS As String
    Public Property VL_BC_PIS As String
    Public Property ALIQ_PIS As String
    Public Property VL_PIS As String
    Public Property CST_COFINS As String
    Public Property VL_BC_COFINS As String
    Public Property ALIQ_COFINS As String
    Public Property VL_COFINS As String
    ''' <summary>
    ''' Only one COD_CTA here, whereas RegD201 and RegD205 each carry their own.
    ''' </summary>
    Public Property COD_CTA As String
End Class
End Namespace
