' Holds one M211 record; REG is fixed at "M211" and the five other properties keep whatever
' strings callers assign.
Namespace Registros
<ComClass()> _
Public Class RegM211

    Public ReadOnly Property REG As String
        Get
            Return "M211"
        End Get
    End Property
    Public Property IND_TIP_COOP As String
    Public Property VL_BC_CONT_ANT_EXC_COOP As String
    Public Property VL_EXC_COOP_GER As String
    Public Property VL_EXC_ESP_COOP As String
    Public Property VL_BC_CONT As String
End Class
End Namespace
