' Holds one M350 record; REG is "M350", and VL_TOT_BC is stored as given, not computed from other
' fields.
Namespace Registros
<ComClass()> _
Public Class RegM350

    Public ReadOnly Property REG As String
        Get
            Return "M350"
        End Get
    End Property
    Public Property VL_TOT_FOL As String
    Public Property VL_EXC_BC As String
    Public Property VL_TOT_BC As String
    Public Property ALIQ_PIS_FOL As String
    Public Property VL_TOT_CONT_FOL As String
End Class
End Namespace
