' Holds one M210 record: REG always returns the code "M210", and each other property is a String
' stored as given, with no parsing, validation or formatting.
Namespace Registros
''' <summary>
''' ComClass makes the class and its public properties reachable from COM clients.
''' </summary>
<ComClass()> _
Public Class RegM210

    Public ReadOnly Property REG As String
        Get
            Return "M210"
        End Get
    End Property
    Public Property COD_CONT As String
    Public Property VL_REC_BRT As String
    Public Property VL_BC_CONT As String
    Public Property ALIQ_PIS As String
    Public Property QUANT_BC_PIS As String
    Public Property ALIQ_PIS_QUANT As String
    Public Property VL_CONT_APUR As String
    Public Property VL_AJUS_ACRES As String
    Public Property VL_AJUS_REDUC As String
    Public Property VL_CONT_DIFER As String
    Public Property VL_CONT_DIFER_ANT As String
    Public Property VL_CONT_PER As String
    Public Property VL_AJUS_ACRES_BC_PIS As String
    Public Property VL_AJUS_REDUC_BC_PIS As String
    Public Property VL_BC_CONT_AJUS As String
End Class
End Namespace
