' Holds one M410 record, a child listed under RegM400.M410; REG is "M410" and the other properties
' are plain strings.
Namespace Registros
<ComClass()> _
Public Class RegM410

    Public ReadOnly Property REG As String
        Get
            Return "M410"
        End Get
    End Property
    Public Property NAT_REC As String
    Public Property VL_REC As String
    Public Property COD_CTA As String
    Public Property DESC_COMPL As String
    Public Property COD_FILIAL As String
End Class
End Namespace
