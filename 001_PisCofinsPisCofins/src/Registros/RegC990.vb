' COM-visible C990 record; QTD_LIN_C is a plain string that this class never computes.
Namespace Registros
<ComClass()> _
Public Class RegC990

#Region "Campos"
    Public ReadOnly Property REG() As String
        Get
            Return "C990"
        End Get
    End Property
    Public Property QTD_LIN_C() As String
#End Region

End Class
End Namespace
