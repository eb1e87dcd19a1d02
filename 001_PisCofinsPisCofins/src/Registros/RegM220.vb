' Holds one M220 record; REG is always "M220", and every other field, DT_REF included, stays as
' the raw string assigned.
Namespace Registros
<ComClass()> _
Public Class RegM220

    Public ReadOnly Property REG As String
        Get
            Return "M220"
        End Get
    End Property
    Public Property IND_AJ As String
    Public Property VL_AJ As String
    Public Property COD_AJ As String
    Public Property NUM_DOC As String
    Public Property DESCR_AJ As String
    Public Property DT_REF As String
End Class
End Namespace
