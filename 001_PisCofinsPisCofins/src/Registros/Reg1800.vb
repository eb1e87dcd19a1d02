Namespace Registros
''' <summary>
''' Reg1800, Reg1809 and Reg1990 share one file but hold no references to each other, so linking
''' them into one block is left to the caller.
''' </summary>
<ComClass()>
Public Class Reg1800
    Public ReadOnly Property REG As String
        Get
            Return "1800"
        End Get
    End Property
    Public Property INC_IMOB As String
    Public Property REC_RECEB_RET As String
    Public Property REC_FIN_RET As String
    Public Property BC_RET As String
    ''' <summary>
    ''' The rate is plain text, and nothing here checks BC_RET against ALIQ_RET or any amount.
    ''' </summary>
    Public Property ALIQ_RET As String
    Public Property VL_REC_UNI As String
    ''' <summary>
    ''' DT_REC_UNI is a String, so no date format is enforced here.
    ''' </summary>
    Public Property DT_REC_UNI As String
    Public Property COD_REC As String
End Class

<ComClass()>
Public Class Reg1809
    Public ReadOnly Property REG As String
        Get
            Return "1809"
        End Get
    End Property
    Public Property NUM_PROC As String
    Public Property IND_PROC As String
End Class

<ComClass()>
Public Class Reg1990
    Public ReadOnly Property REG As String
        Get
            Return "1990"
        End Get
    End Property
    ''' <summary>
    ''' QTD_LIN_1 is a plain String, and nothing in this class counts records to fill it.
    ''' </summary>
    Public Property QTD_LIN_1 As String
End Class
End Namespace
