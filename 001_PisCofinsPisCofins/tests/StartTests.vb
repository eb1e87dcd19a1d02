''' <summary>The start, the form's lists and its own rules.</summary>
<Collection("Form")>
Public Class StartTests
    ''' <summary>A form of its own, loaded on this class's data (the shared one serves the generation tests).</summary>
    Private Shared F As FRM_PISCOFINS
    ''' <summary>
    ''' Filled once by the shared constructor with the start date the new form shows right after
    ''' Show; Start_lista_grupos_ativos_e_nome_do_banco expects the first day of the current month,
    ''' as "01/MM/yyyy".
    ''' </summary>
    Private Shared DataInicialPadrao As String

    ''' <summary>
    ''' Runs once, before any test of this class: group 2 is inactive, branch 3 is closed
    ''' (STS_FILIAL 1) and branch 4 sits alone in group 3 with TP_REGIME_APURAC_PIS_COFINS 1, which
    ''' gives the tests below their non-cumulative and cumulative cases.
    ''' </summary>
    Shared Sub New()
        ' Emptied first so that the form's lists and queries see only the rows inserted here.
        LimpaBanco()
        Exec("INSERT INTO PRC_GRP_ECON (CD_GRP_ECON,NM_GRP_ECON,STS_GRP_ECON) VALUES (1,'GRUPO UM',0); INSERT INTO PRC_GRP_ECON (CD_GRP_ECON,NM_GRP_ECON,STS_GRP_ECON) VALUES (2,'GRUPO INATIVO',1);" &
             "INSERT INTO PRC_GRP_ECON (CD_GRP_ECON,NM_GRP_ECON,STS_GRP_ECON) VALUES (3,'GRUPO CUMULATIVO',0);" &
             "INSERT INTO PRC_FILIAL (CD_EMP,CD_FILIAL,NM_FILIAL,NM_FILIAL_LISTA,STS_FILIAL,ORDEM_LST_FILIAL,TP_REGIME_APURAC_PIS_COFINS,CGC) VALUES (1,1,'LOJA A','LOJA A',0,2,0,'11111111000111');" &
             "INSERT INTO PRC_FILIAL (CD_EMP,CD_FILIAL,NM_FILIAL,NM_FILIAL_LISTA,STS_FILIAL,ORDEM_LST_FILIAL,TP_REGIME_APURAC_PIS_COFINS,CGC) VALUES (1,2,'LOJA B','LOJA B',0,1,0,'11111111000292');" &
             "INSERT INTO PRC_FILIAL (CD_EMP,CD_FILIAL,NM_FILIAL,NM_FILIAL_LISTA,STS_FILIAL,ORDEM_LST_FILIAL,TP_REGIME_APURAC_PIS_COFINS,CGC) VALUES (1,3,'LOJA FECHADA','LOJA FECHADA',1,3,0,'11111111000373');" &
             "INSERT INTO PRC_FILIAL (CD_EMP,CD_FILIAL,NM_FILIAL,NM_FILIAL_LISTA,STS_FILIAL,ORDEM_LST_FILIAL,TP_REGIME_APURAC_PIS_COFINS,CGC) VALUES (1,4,'LOJA C','LOJA C',0,1,1,'22222222000122');" &
             "INSERT INTO PRC_GRP_ECON_PRC_FILIAL (CD_GRP_ECON,CD_EMP,CD_FILIAL) VALUES (1,1,1); INSERT INTO PRC_GRP_ECON_PRC_FILIAL (CD_GRP_ECON,CD_EMP,CD_FILIAL) VALUES (1,1,2);" &
             "INSERT INTO PRC_GRP_ECON_PRC_FILIAL (CD_GRP_ECON,CD_EMP,CD_FILIAL) VALUES (1,1,3); INSERT INTO PRC_GRP_ECON_PRC_FILIAL (CD_GRP_ECON,CD_EMP,CD_FILIAL) VALUES (3,1,4);" &
             "INSERT INTO GLB_IMPOSTOS (TIPO_IMPOSTO,PERC_IMP) VALUES (1,1.65); INSERT INTO GLB_IMPOSTOS (TIPO_IMPOSTO,PERC_IMP) VALUES (2,7.6);" &
             "INSERT INTO GLB_IMPOSTOS (TIPO_IMPOSTO,PERC_IMP) VALUES (32,0.65); INSERT INTO GLB_IMPOSTOS (TIPO_IMPOSTO,PERC_IMP) VALUES (33,3)")
        ' Locals, not the shared fields: the UI thread must not wait for this type's initializer.
        Dim Novo As FRM_PISCOFINS = Nothing, Inicio As String = ""
        ' The form is created, shown and read on the UI thread that runs the message loop; these
        ' controls are only used from there.
        UI(Sub()
               Novo = New FRM_PISCOFINS()
               Novo.Show()
               Inicio = Novo.MSK_DT_INI.Text
           End Sub)
        ' The shared fields are set only after UI has returned, on the test's own thread.
        F = Novo : DataInicialPadrao = Inicio
    End Sub

    ''' <summary>
    ''' GetItemText gives the text the list displays, so data-bound items come out as names rather
    ''' than as the objects bound.
    ''' </summary>
    Private Shared Function Itens(ByVal Lst As ListBox) As String()
        Return Lst.Items.Cast(Of Object).Select(Function(i) Lst.GetItemText(i)).ToArray()
    End Function

    <Fact>
    Public Sub Start_lista_grupos_ativos_e_nome_do_banco()
        ' Sorted before comparing, so only membership is checked; the inactive group 2 must be
        ' missing.
        UI(Sub()
               Assert.Equal({"GRUPO CUMULATIVO", "GRUPO UM"}, Itens(F.LST_GRP_ECON).OrderBy(Function(s) s).ToArray())
               Assert.Contains("Banco Dados : ERP", F.StatusStrip1.Items.Cast(Of ToolStripItem).Select(Function(i) i.Text))
               Assert.Equal("01/" & Date.Today.ToString("MM/yyyy"), DataInicialPadrao)
           End Sub)
    End Sub

    ''' <summary>
    ''' AbreConexaoNew on the test siga2.ini with a server that doesn't answer listed first, the grid
    ''' clicked on Linha (-1: closed unpicked); returns its result.
    ''' </summary>
    Private Shared Function AbreComDoisServidores(ByVal Linha As Integer, ByRef Cnn As SqlClient.SqlConnection) As Boolean
        ' A directory with a unique name, so the rewritten siga2.ini never overwrites the one the
        ' other tests use.
        Dim Dir = IO.Path.Combine(IO.Path.GetTempPath(), "ini" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(Dir)
        Dim Ini = IO.File.ReadAllText(IO.Path.Combine(Environment.GetEnvironmentVariable("WINDIR"), "siga2.ini"))
        ' Substring(9) drops the 9 characters of "Servidor="; for example "Servidor=srv,1433"
        ' gives "srv,1433".
        Dim Servidor = Ini.Split({vbCrLf, vbLf}, StringSplitOptions.None).First(Function(l) l.StartsWith("Servidor=")).Substring(9)
        Ini = Ini.Replace("Servidor=" & Servidor, "Servidor=127.0.0.1,1×" & Servidor).Replace("Arquivo Dados=ERP", "Arquivo Dados=NENHUM×ERP") _
                 .Replace("Ambiente=Produção", "Ambiente=A×B").Replace("Conexao=0", "Conexao=0×0").Replace("User Name=sped", "User Name=x×sped").Replace("Password=sped", "Password=x×sped").Replace("Security=0", "Security=0×0")
        IO.File.WriteAllText(IO.Path.Combine(Dir, "siga2.ini"), Ini)
        Dim Antes = Environment.GetEnvironmentVariable("WINDIR")
        Dim Aberta As Boolean, C As SqlClient.SqlConnection = Nothing
        Try
            ' AbreConexaoNew reads siga2.ini from WINDIR, so it is pointed at the temporary copy
            ' only for this call.
            Environment.SetEnvironmentVariable("WINDIR", Dir)
            ' FechaDialogos clicks this row of the selection grid when it appears; -1 makes it
            ' close the grid with no pick.
            LinhaBanco = Linha
            ' The grid is filled once a start: a fresh one, as the program has.
            UI(Sub()
                   Global.PisCofins.PisCofins.My.MyProject.Forms.PRC_SELECIONA_BANCO.GridBanco.Rows.Clear()
                   ' Called on the UI thread, where the timer that answers the selection form runs
                   ' too.
                   Aberta = AbreConexaoNew(C)
               End Sub)
        Finally
            ' Restored in Finally, so a failing call still leaves later tests on the real ini and
            ' an unpicked grid.
            Environment.SetEnvironmentVariable("WINDIR", Antes)
            LinhaBanco = -1
        End Try
        ' Copied out here because a VB lambda cannot use a ByRef parameter, so the lambda fills
        ' the local C instead.
        Cnn = C
        Return Aberta
    End Function

    <Fact>
    Public Sub Varios_servidores_usa_a_linha_escolhida()
        Dim Cnn As SqlClient.SqlConnection = Nothing
        Try
            ' Row 1 is the second entry, the server that answers.
            Assert.True(AbreComDoisServidores(1, Cnn))
            ' Counts rows without the grid's empty new row: one row per server listed.
            Assert.Equal(2, PRC_SELECIONA_BANCO_Linhas())
            Assert.Equal(ConnectionState.Open, Cnn.State)
            Assert.Equal("ERP", Nomebanco)
        Finally
            ' The connection opened by this test is closed here; the shared Cn is not touched.
            If Cnn IsNot Nothing Then Cnn.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Nenhum_banco_escolhido_encerra()
        Dim Cnn As SqlClient.SqlConnection = Nothing
        Mensagens.Clear()
        ' With no row picked the call returns False, leaves the connection Nothing and shows
        ' exactly one message.
        Assert.False(AbreComDoisServidores(-1, Cnn))
        Assert.Null(Cnn)
        Assert.Equal({"Nenhum banco foi selecionado. A aplicação será finalizada."}, Mensagens)
    End Sub

    ' A click on the grid's header or on its empty new row picks no database.
    <Fact>
    Public Sub Cabecalho_e_linha_nova_nao_escolhem_banco()
        UI(Sub()
               Dim Tela = Global.PisCofins.PisCofins.My.MyProject.Forms.PRC_SELECIONA_BANCO, Grid = Tela.GridBanco
               Grid.Rows.Clear()
               Grid.Rows.Add("127.0.0.1", "ERP", "sped", "sped", "0")
               ' Preset to -1 so that any pick made by the handler would show as a changed value.
               IndexVetConexao = -1
               ' The grid's own handler, as the click on those rows raises it.
               For Each Linha In {-1, Grid.Rows.Count - 1}
                   ' The private handler is invoked by reflection with the form as target and the
                   ' grid as sender.
                   GetType(PRC_SELECIONA_BANCO).GetMethod("DataGridView1_CellContentClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Tela, {Grid, New DataGridViewCellEventArgs(0, Linha)})
               Next
               Assert.Equal(-1, IndexVetConexao)
               ' Cleared again so that the next use of the selection form starts from an empty
               ' grid.
               Grid.Rows.Clear()
           End Sub)
    End Sub

    ' The database calls that the start and every job rest on: the table/fields/criteria form reads
    ' rows, and a list fills without an item-data column; a failed query or a date parameter that
    ' doesn't convert leaves no transaction open for the next query; a date in a format of the call's
    ' own leaves FormData as it was; an afternoon hour stays in the afternoon.
    <Fact>
    Public Sub Consultas_ao_banco()
        UI(Sub()
               Dim Ds As New DataSet
               ' Ordered by NM_GRP_ECON, so row 0 is the first active name in alphabetical order.
               Assert.True(RetornaRegistro(Ds, "PRC_GRP_ECON", "NM_GRP_ECON", "STS_GRP_ECON = 0", "NM_GRP_ECON"))
               Assert.Equal("GRUPO CUMULATIVO", Ds.Tables(0).Rows(0)(0))
               Dim Lst As New ListBox
               F.Controls.Add(Lst)
               CarregaLista(Lst, "PRC_GRP_ECON", "NM_GRP_ECON", , "STS_GRP_ECON = 0", "NM_GRP_ECON")
               Assert.Equal({"GRUPO CUMULATIVO", "GRUPO UM"}, Itens(Lst))
               F.Controls.Remove(Lst)
               ' A bad statement and a bad table both make RetornaRegistro return False rather
               ' than throw.
               Assert.False(RetornaRegistro(Ds, "SELECT CD_GRP_ECON FROM TABELA_QUE_NAO_EXISTE"))
               Assert.False(RetornaRegistro(Ds, "TABELA_QUE_NAO_EXISTE", "CD_GRP_ECON"))
               ' 31/02/2024 is not a date, so the Data parameter fails to convert.
               Assert.False(RetornaRegistro(Ds, "SELECT CD_GRP_ECON FROM PRC_GRP_ECON WHERE @Dt > 0", New List(Of Parametros) From {New Parametros With {.Campo = "@Dt", .ValorCampo = "31/02/2024", .TipoCampos = TipoCampos.Data}}))
               ' Must run right after the failures: it fails if any of them left a transaction
               ' open.
               Assert.True(RetornaRegistro(Ds, "SELECT CD_GRP_ECON FROM PRC_GRP_ECON"))
               Dim Formato = FormData
               ' The call's own format gives ISO order in quotes: 05/03/2024 becomes '2024-03-05'.
               Assert.Equal("'2024-03-05'", Retorna_Data("05/03/2024", "yyyy-MM-dd"))
               Assert.Equal(Formato, FormData)
               ' Checked on 15:30, so a 12-hour reading that turned it into 03:30 would fail.
               Assert.EndsWith(" 15:30:00'", Retorna_Hora("15:30:00"))
           End Sub)
    End Sub

    Private Shared Function PRC_SELECIONA_BANCO_Linhas() As Integer
        Dim N As Integer
        UI(Sub() N = Global.PisCofins.PisCofins.My.MyProject.Forms.PRC_SELECIONA_BANCO.GridBanco.Rows.Cast(Of DataGridViewRow).Count(Function(r) Not r.IsNewRow))
        Return N
    End Function

    <Fact>
    Public Sub Grupo_lista_filiais_ativas_na_ordem_e_aliquotas_do_regime()
        UI(Sub()
               ' Setting SelectedValue makes the form refill LST_FILIAIS: LOJA B comes first
               ' (ORDEM_LST_FILIAL 1 before 2) and the closed LOJA FECHADA is left out.
               F.LST_GRP_ECON.SelectedValue = "1"
               Assert.Equal({"LOJA B", "LOJA A"}, Itens(F.LST_FILIAIS))
               Assert.Equal("Alíquota Pis Não Cumulativo = 1,65", F.LBL_ALIQ_PIS.Text)
               Assert.Equal("Alíquota Cofins Não Cumulativo = 7,60", F.LBL_ALIQ_COFINS.Text)
               ' Group 3's only branch has regime 1, so the labels switch to the cumulative rates,
               ' 0,65 and 3,00.
               F.LST_GRP_ECON.SelectedValue = "3"
               Assert.Equal({"LOJA C"}, Itens(F.LST_FILIAIS))
               Assert.Equal("Alíquota Pis Cumulativo = 0,65", F.LBL_ALIQ_PIS.Text)
               Assert.Equal("Alíquota Cofins Cumulativo = 3,00", F.LBL_ALIQ_COFINS.Text)
           End Sub)
        ' A group without active branches lists none.
        Exec("INSERT INTO PRC_GRP_ECON (CD_GRP_ECON,NM_GRP_ECON,STS_GRP_ECON) VALUES (4,'GRUPO SEM FILIAIS',0)")
        Try
            UI(Sub()
                   F.Limpar()
                   F.LST_GRP_ECON.SelectedValue = "4"
                   Assert.Empty(Itens(F.LST_FILIAIS))
               End Sub)
        Finally
            ' The extra group is removed and the form cleared, so later tests see the
            ' constructor's data.
            Exec("DELETE FROM PRC_GRP_ECON WHERE CD_GRP_ECON = 4")
            UI(Sub() F.Limpar())
        End Try
    End Sub

    <Fact>
    Public Sub Todas_as_filiais_marca_e_desmarca()
        UI(Sub()
               F.LST_GRP_ECON.SelectedValue = "1"
               ' Ticking the box selects every listed branch, here both active ones of group 1.
               F.CHK_GRP_ECON.Checked = True
               Assert.Equal(2, F.LST_FILIAIS.SelectedItems.Count)
               F.CHK_GRP_ECON.Checked = False
               ' Mono's data-bound ListBox keeps the row of its current position selected.
               Assert.InRange(F.LST_FILIAIS.SelectedItems.Count, 0, 1)
           End Sub)
    End Sub

    <Fact>
    Public Sub Regras_do_formulario()
        UI(Sub()
               F.MSK_DT_INI.Text = "10/02/2024"
               F.MSK_DT_INI.Focus()
               ' Focus leaves the start date, and the end date becomes that month's last day:
               ' 10/02/2024 gives 29/02/2024 in the leap year 2024.
               F.CMD_GERAR.Focus()
               Assert.Equal("29/02/2024", F.MSK_DT_FIM.Text)
               F.CBO_TP_ESCRT.SelectedIndex = 1
               Assert.True(F.TXT_RECBIBO.Enabled)
               Mensagens.Clear()
               ' Type index 1 needs a receipt: empty fails, and "123" fails because 41 characters
               ' are required.
               Assert.False(F.Validadados())
               F.TXT_RECBIBO.Text = "123"
               Assert.False(F.Validadados())
               F.CBO_TP_ESCRT.SelectedIndex = 0
               Assert.False(F.TXT_RECBIBO.Enabled)
               ' Month 13 makes the end date invalid; the last valid date passes.
               F.MSK_DT_FIM.Text = "31/13/2024"
               Assert.False(F.Validadados())
               F.MSK_DT_FIM.Text = "29/02/2024"
               Assert.True(F.Validadados())
           End Sub)
        ' The timer collected the three message texts in the order they were shown.
        Assert.Equal({"Dados do Recibo anterior não informado", "Dados do Recibo anterior devem ser de 41 caracteres", "Data Final não é uma data válida"}, Mensagens)
    End Sub

    Private Shared Function Xdotool(ByVal Args As String) As String
        Dim P = Process.Start(New ProcessStartInfo("xdotool", Args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' Output is read to the end before WaitForExit, so a full output pipe cannot block the
        ' tool.
        Dim Saida = P.StandardOutput.ReadToEnd()
        P.WaitForExit()
        Return Saida.Trim()
    End Function

    <Fact>
    Public Sub Sair_encerra_o_programa()
        Dim Abertos As List(Of System.Windows.Forms.Form) = Nothing
        UI(Sub()
               ' The visible forms of this process are hidden, so the title search below finds the
               ' window of the new process.
               Abertos = Application.OpenForms.Cast(Of System.Windows.Forms.Form).Where(Function(x) x.Visible).ToList()
               Abertos.ForEach(Sub(x) x.Hide())
           End Sub)
        ' A second copy of the program, started under mono with the assembly path in quotes.
        Dim P = Process.Start(New ProcessStartInfo("mono", """" & GetType(FRM_PISCOFINS).Assembly.Location & """") With {.UseShellExecute = False})
        Try
            ' --sync waits until a matching visible window exists; the first window id is used.
            Dim Janela = Xdotool("search --sync --onlyvisible --name ""Gerador SPED""").Split(CChar(vbLf))(0)
            ' The "Geometry: WxH" line gives the width and height of the window drawn.
            Dim Tamanho = Xdotool("getwindowgeometry " & Janela).Split(CChar(vbLf)).First(Function(l) l.Contains("Geometry")).Split(" "c).Last().Split("x"c)
            ' CMD_SAIR's centre in the designer's 878x387 client area, scaled to the window drawn.
            Xdotool(String.Format("mousemove --window {0} {1} {2} click 1", Janela, CInt(805 * CInt(Tamanho(0)) / 878), CInt(176 * CInt(Tamanho(1)) / 387)))
            Assert.True(P.WaitForExit(30000))
            ' Sair must end the process within 30 seconds with exit code 0.
            Assert.Equal(0, P.ExitCode)
        Finally
            ' A process still running is killed, and the hidden forms are shown again for the
            ' other tests.
            If Not P.HasExited Then P.Kill()
            UI(Sub() Abertos.ForEach(Sub(x) x.Show()))
        End Try
    End Sub
End Class
