' Holds one M300 record; REG is fixed at "M300", and the period and date fields, PER_APUR and
' DT_RECEB, are unvalidated strings like the amounts.
Namespace Registros
<ComClass()> _
Public Class RegM300

    Public ReadOnly Property REG As String
        Get
            Return "M300"
        End Get
    End Property
    Public Property COD_CONT As String
    Public Property VL_CONT_APUR_DIFER As String
    Public Property NAT_CRED_DESC As String
    Public Property VL_CRED_DESC_DIFER As String
    Public Property VL_CONT_DIFER_ANT As String
    Public Property PER_APUR As String
    Public Property DT_RECEB As String
End Class
End Namespace
