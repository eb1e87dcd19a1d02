' Models a COM-visible record with fixed REG "0900" that holds, as strings, a pair of values for
' each of six blocks and a pair for the whole period.
Namespace Registros
<ComClass()> _
Public Class Reg0900

    Public ReadOnly Property REG As String
        Get
            REG = "0900"
        End Get
    End Property
    Public Property REC_TOTAL_BLOCO_A As String
    Public Property REC_NRB_BLOCO_A As String
    Public Property REC_TOTAL_BLOCO_C As String
    Public Property REC_NRB_BLOCO_C As String
    Public Property REC_TOTAL_BLOCO_D As String
    Public Property REC_NRB_BLOCO_D As String
    Public Property REC_TOTAL_BLOCO_F As String
    Public Property REC_NRB_BLOCO_F As String
    Public Property REC_TOTAL_BLOCO_I As String
    Public Property REC_NRB_BLOCO_I As String
    Public Property REC_TOTAL_BLOCO_1 As String
    Public Property REC_NRB_BLOCO_1 As String
    ''' <summary>
    ''' The class computes no totals from the per-block values, so whatever callers assign to the
    ''' period fields is returned unchanged.
    ''' </summary>
    Public Property REC_TOTAL_PERIODO As String
    Public Property REC_TOTAL_NRB_PERÍODO As String
End Class
End Namespace
