' Holds the A990 record: a fixed REG code and an Integer QTD_LIN_A. Callers can set QTD_LIN_A but
' cannot read it, because its getter is Private.
Imports PisCofins.PisCofins.Utils

Namespace Registros
<Microsoft.VisualBasic.ComClass()> Public Class RegA990
    Public ReadOnly Property REG() As String
        Get
            Return "A990"
        End Get
    End Property
    ''' <summary>
    ''' Defaults to 0 until set, and nothing in this class computes the value, so the caller must
    ''' supply it.
    ''' </summary>
    Private privateQTD_LIN_A As Integer
    Public Property QTD_LIN_A() As Integer
        Set(ByVal value As Integer)
            privateQTD_LIN_A = value
        End Set
        Private Get
            Return privateQTD_LIN_A
        End Get
    End Property
End Class
End Namespace
