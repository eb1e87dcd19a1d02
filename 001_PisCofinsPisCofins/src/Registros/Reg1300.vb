Namespace Registros
''' <summary>
''' Pis_Cofins - Série de retenções na fonte - Informações Consolidadas da Retenção de PIS/PASEP
''' Total das Contribuições Retidas Por Órgão Público
''' </summary>
<ComClass()>
Public Class Reg1300

    Public ReadOnly Property REG() As String
        Get
            Return "1300"
        End Get
    End Property

    ''' <summary>
    ''' Amounts are held as text, so nothing here computes them or checks them against each other.
    ''' </summary>
    Public Property IND_NAT_RET() As String
    Public Property PR_REC_RET() As String
    Public Property VL_RET_APU() As String
    Public Property VL_RET_DED() As String
    Public Property VL_RET_PER() As String
    Public Property VL_RET_DCOMP() As String
    Public Property SLD_RET() As String

End Class
End Namespace
