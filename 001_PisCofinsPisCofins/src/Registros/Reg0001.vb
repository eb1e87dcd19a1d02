Imports System.Runtime.InteropServices
Namespace Registros
<ComClass()> _
Public Class Reg0001
    Public ReadOnly Property REG As String
        Get
            Return "0001"
        End Get
    End Property

    Public Property IND_MOV As String
    'Indicador de movimento:
    '0- Bloco com dados informados;
    '1- Bloco sem dados informados.

End Class
End Namespace
