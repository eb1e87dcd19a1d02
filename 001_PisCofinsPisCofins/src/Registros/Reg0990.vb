Namespace Registros
''' <summary>
''' Pairs the fixed record code "0990" with an integer count that is stored and returned unchanged,
''' and exposes both to COM.
''' </summary>
<ComClass()> _
Public Class Reg0990

    Private privateQTD_LIN_0 As Integer

    Public ReadOnly Property REG As String
        Get
            ' Assigning to the property name sets its return value, so every read gives this
            ' constant.
            REG = "0990"
        End Get
    End Property

    Public Property QTD_LIN_0 As Integer
        Get
            Return privateQTD_LIN_0
        End Get
        Set(value As Integer)
            privateQTD_LIN_0 = value
        End Set
    End Property

End Class
End Namespace
