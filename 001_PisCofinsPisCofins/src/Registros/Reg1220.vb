Namespace Registros
''' <summary>
'''Pis/Cofins - Detalhamento do Crédito Disponível por Períodos de Apuração Anteriores – Pis
''' </summary>
<ComClass()>
Public Class Reg1220

    ''' <summary>
    ''' The property has no setter, so COM clients can read the record code but never change it.
    ''' </summary>
    Public ReadOnly Property REG() As String
        Get
            Return "1220"
        End Get
    End Property

    Public Property PER_APU_CRED() As String
    Public Property ORIG_CRED() As String
    Public Property COD_CRED() As String
    Public Property VL_CRED() As String

End Class
End Namespace
