' Holds one M400 record with its M410 children; REG is "M400" and other values are strings.
Namespace Registros
<ComClass()> _
Public Class RegM400

    Public ReadOnly Property REG As String
        Get
            Return "M400"
        End Get
    End Property
    Public Property CST_PIS As String
    Public Property VL_TOT_REC As String
    Public Property COD_CTA As String
    Public Property COD_FILIAL As String
    Public Property DESC_COMPL As String
    Public Property CD_FILIAL As String
    ''' <summary>
    ''' Nothing until the caller assigns a list.
    ''' </summary>
    Public Property M410 As List(Of RegM410)
End Class
End Namespace
