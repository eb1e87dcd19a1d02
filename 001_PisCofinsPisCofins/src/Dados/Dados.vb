''' <summary>
''' Shared state of one generation and the progress messages of the form. The data functions that
''' read the database and fill RegSped stand in the other Dados.*.vb files, one per block group.
''' </summary>
Public Module Dados
    Public RegSped As Escrituracao_PisCofins_Digital
    Public SqlFil As String = ""
    Public FiliL_Rep_Agrup As Integer
    Public AgrupaFiliais As Integer
    Public NomeFilial As String = ""
    Public CodCta As String = ""
    Public CodCtaReduzida As Boolean
    Public GrupoEconomico As Integer
    Public CodVersao As Integer
    Public RsRegC As DataSet
    Public Cronometro As New Stopwatch
    Public Registro0500 As Boolean
    Public Contador0150 As Long, Contador0200 As Long, Contador0400 As Long, Contador0500 As Long
    Public contadorC491 As Long, ContadorC495 As Long
    Public ContadorRegistroC010 As Integer, ContadorRegistroD010 As Integer, ContadorRegistroF010 As Integer
    Public ContadorM200 As Integer, Contador1100 As Integer, Contador1500 As Integer

    ''' <summary>Second message line of the form (LBL_MSG).</summary>
    Public Sub MsgDisplay(ByVal Msg As String)
        FRM_PISCOFINS.LBL_MSG.Text = Msg
        FRM_PISCOFINS.LBL_MSG.Refresh()
    End Sub

    ''' <summary>First message line of the form (LBL_FILIAL), the progress of the generation.</summary>
    Public Sub MsgDisplay2(ByVal Msg As String)
        FRM_PISCOFINS.LBL_FILIAL.Text = Msg
        FRM_PISCOFINS.LBL_FILIAL.Refresh()
    End Sub
End Module
