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

    ''' <summary>The file's numbers: decimal comma.</summary>
    Private ReadOnly CulturaSped As New Globalization.CultureInfo("pt-BR")

    ''' <summary>The period as the data functions' queries take it: @DtIni and @DtFim, dd/MM/yyyy as RetornaRegistro binds dates.</summary>
    Private Function ParametrosPeriodo(ByVal DtIni As Date, ByVal DtFim As Date) As List(Of Parametros)
        Dim Inv = Globalization.CultureInfo.InvariantCulture
        Return New List(Of Parametros) From {
            New Parametros With {.Campo = "@DtIni", .ValorCampo = DtIni.ToString("dd/MM/yyyy", Inv), .TipoCampos = TipoCampos.Data},
            New Parametros With {.Campo = "@DtFim", .ValorCampo = DtFim.ToString("dd/MM/yyyy", Inv), .TipoCampos = TipoCampos.Data}}
    End Function

    ''' <summary>A column's value as text: "" for NULL, decimals with a point, the rest trimmed.</summary>
    Private Function TextoCampo(ByVal V As Object) As String
        If V Is Nothing OrElse IsDBNull(V) Then Return ""
        If TypeOf V Is Decimal Then Return CDec(V).ToString(Globalization.CultureInfo.InvariantCulture)
        Return V.ToString.Trim
    End Function

    ''' <summary>A column's number, 0 for NULL.</summary>
    Private Function NumeroCampo(ByVal V As Object) As Decimal
        If V Is Nothing OrElse IsDBNull(V) Then Return 0D
        Return Convert.ToDecimal(V, Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>A column's date as the file writes it, ddMMyyyy ("" for NULL).</summary>
    Private Function DataSped(ByVal V As Object) As String
        If V Is Nothing OrElse IsDBNull(V) Then Return ""
        Return Convert.ToDateTime(V, Globalization.CultureInfo.InvariantCulture).ToString("ddMMyyyy")
    End Function

    ''' <summary>An amount as the file writes it: decimal comma, 2 places (rates 4); NULL is 0.</summary>
    Private Function ValorSped(ByVal V As Object, Optional ByVal Casas As Integer = 2) As String
        Return NumeroCampo(V).ToString("0." & New String("0"c, Casas), CulturaSped)
    End Function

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
