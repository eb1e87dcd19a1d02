' Models a COM-visible record with fixed REG "1010" whose six fields, the date included, are
' stored as unvalidated strings.
Namespace Registros
<ComClass()> _
Public Class Reg1010

    Public ReadOnly Property REG As String
        Get
            REG = "1010"
        End Get
    End Property
    Public Property NUM_PROC As String
    Public Property ID_SEC_JUD As String
    Public Property ID_VARA As String
    Public Property IND_NAT_ACAO As String
    Public Property DESC_DEC_JUD As String
    Public Property DT_SENT_JUD As String
End Class
End Namespace
