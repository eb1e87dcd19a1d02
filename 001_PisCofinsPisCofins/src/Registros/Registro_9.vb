' Declares the COM-visible 9xxx records. Each has a fixed REG code plus string fields that the
' class neither computes nor checks, so whatever fills them must supply the values.
Namespace Registros
<ComClass()>
Public Class Reg9001
    Public ReadOnly Property REG As String
        Get
            Return "9001"
        End Get
    End Property
    Public Property IND_MOV As String
End Class

<ComClass()>
Public Class Reg9900
    Public ReadOnly Property REG As String
        Get
            Return "9900"
        End Get
    End Property
    Public Property REG_BLC As String
    ''' <summary>
    ''' This field is a string like every other field here, so any arithmetic on it must parse it
    ''' first.
    ''' </summary>
    Public Property QTD_REG_BLC As String
End Class

<ComClass()>
Public Class Reg9990
    Public ReadOnly Property REG As String
        Get
            Return "9990"
        End Get
    End Property
    Public Property QTD_LIN_9 As String
End Class

<ComClass()>
Public Class Reg9999
    Public ReadOnly Property REG As String
        Get
            Return "9999"
        End Get
    End Property
    Public Property QTD_LIN As String
End Class
End Namespace
