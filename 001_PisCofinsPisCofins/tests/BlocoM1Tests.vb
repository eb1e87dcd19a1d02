''' <summary>Blocks M and 1: the data functions as CMD_GERAR_Click calls them, written by the block writers.</summary>
<Collection("Form")>
Public Class BlocoM1Tests
    Private Const Periodo As String = "01/03/2024"
    Private Const Fim As String = "31/03/2024"

    Shared Sub New()
        AbreForm()
    End Sub

    ' Branch 71 (non-cumulative) of group 7, with a taxed exit (CST 01), an entry with credit
    ' (CST 50), an exit not taxed (CST 06) and a hand-entered M400/M800 row.
    Private Shared Sub DadosM()
        Exec("DELETE FROM PRC_FILIAL WHERE CD_FILIAL = 71; DELETE FROM GLB_MOV_OP WHERE CD_MOV_OP = 71;" &
             "DELETE FROM EST_NF_SAI WHERE CD_FILIAL = 71; DELETE FROM EST_NF_SAI_IT WHERE CD_FILIAL = 71;" &
             "DELETE FROM EST_NF_ENT WHERE CD_FILIAL = 71; DELETE FROM EST_NF_ENT_IT WHERE CD_FILIAL = 71;" &
             "DELETE FROM CTB_PIS_COFINS_M400_M800 WHERE CD_FILIAL = 71;" &
             "INSERT INTO PRC_FILIAL (CD_EMP, CD_FILIAL, NM_FILIAL, STS_FILIAL, TP_REGIME_APURAC_PIS_COFINS) VALUES (1,71,'LOJA M',0,0);" &
             "INSERT INTO GLB_MOV_OP (CD_MOV_OP, TP_MOV, FLAG_NAO_GERAR_ARQ_SPED) VALUES (71,1,0);" &
             "INSERT INTO EST_NF_SAI (CD_EMP, CD_FILIAL, CD_NF, CD_NT_MOV, DT_EMI_NF, STS_NF) VALUES (1,71,1,71,'2024-03-10',0);" &
             "INSERT INTO EST_NF_SAI_IT (CD_EMP, CD_FILIAL, CD_NF, CD_IT, VLR_TOT_IT, CST_PIS, VLR_BASE_PIS, CST_COFINS, VLR_BASE_COFINS) VALUES (1,71,1,1,1000,'01',1000,'01',1000);" &
             "INSERT INTO EST_NF_SAI_IT (CD_EMP, CD_FILIAL, CD_NF, CD_IT, VLR_TOT_IT, CST_PIS, VLR_BASE_PIS, CST_COFINS, VLR_BASE_COFINS) VALUES (1,71,1,2,300,'06',0,'06',0);" &
             "INSERT INTO EST_NF_SAI (CD_EMP, CD_FILIAL, CD_NF, CD_NT_MOV, DT_EMI_NF, STS_NF) VALUES (1,71,2,71,'2024-04-01',0);" &
             "INSERT INTO EST_NF_SAI_IT (CD_EMP, CD_FILIAL, CD_NF, CD_IT, VLR_TOT_IT, CST_PIS, VLR_BASE_PIS, CST_COFINS, VLR_BASE_COFINS) VALUES (1,71,2,1,5000,'01',5000,'01',5000);" &
             "INSERT INTO EST_NF_ENT (CD_EMP, CD_FILIAL, CD_NF, CD_NT_MOV, DT_ENT) VALUES (1,71,1,71,'2024-03-05');" &
             "INSERT INTO EST_NF_ENT_IT (CD_EMP, CD_FILIAL, CD_NF, CD_IT, VLR_TOT_IT, NAT_BC_CRED, CST_PIS, VLR_BASE_PIS, CST_COFINS, VLR_BASE_COFINS) VALUES (1,71,1,1,400,'01','50',400,'50',400);" &
             "INSERT INTO EST_NF_ENT_IT (CD_EMP, CD_FILIAL, CD_NF, CD_IT, VLR_TOT_IT, NAT_BC_CRED, CST_PIS, VLR_BASE_PIS, CST_COFINS, VLR_BASE_COFINS) VALUES (1,71,1,2,90,'01','70',90,'70',90);" &
             "INSERT INTO CTB_PIS_COFINS_M400_M800 VALUES (1,71,2024,3,'06','06','999',200)")
    End Sub

    ''' <summary>Harness.Escreve for this class's period, at the rates its expected values use.</summary>
    Private Shared Function Escreve(ByVal Gera As Action(Of SpedPisCofins)) As String()
        Return Harness.Escreve(Periodo, Fim, Sub(Sped)
                                                 AliqPis = 1.65 : AliqCofins = 7.6
                                                 Gera(Sped)
                                             End Sub)
    End Function

    <Fact>
    Public Sub BlocoM_credito_da_entrada_desconta_a_contribuicao_da_saida()
        DadosM()
        Dim Linhas = Escreve(Sub(Sped)
                                 RegSped.M001 = New Registros.RegM001 With {.IND_MOV = 0}
                                 RegistrosM100_M500("71", CDate(Periodo), CDate(Fim))
                                 RegistroM200("71", CDate(Periodo), CDate(Fim))
                                 RegistroM400("71", CDate(Periodo), CDate(Fim))
                                 RegistroM600("71", CDate(Periodo), CDate(Fim))
                                 RegistroM800("71", CDate(Periodo), CDate(Fim))
                                 RegSped.M990 = New Registros.RegM990
                                 Sped.GerarArquivoTexto_Bloco_M(RegSped, ContadorM200)
                             End Sub)
        ' PIS: credit 400 x 1,65% = 6,60 against 1000 x 1,65% = 16,50 due; COFINS at 7,6%: 30,40 and 76,00.
        Assert.Equal({"|M001|0|",
                      "|M100|101|0|400,00|1,6500|||6,60|0,00|0,00|0,00|6,60|0|6,60|0,00|",
                      "|M105|01|50|400,00||400,00|400,00||||",
                      "|M200|16,50|6,60|0,00|9,90|0,00|0,00|9,90|0,00|0,00|0,00|0,00|9,90|",
                      "|M205|08|691201|9,90|",
                      "|M210|01|1000,00|1000,00|0,00|0,00|1000,00|1,6500|||16,50|0,00|0,00|0,00|0,00|16,50|",
                      "|M400|06|500,00|||",
                      "|M410|999|500,00|||",
                      "|M500|101|0|400,00|7,6000|||30,40|0,00|0,00|0,00|30,40|0|30,40|0,00|",
                      "|M505|01|50|400,00||400,00|400,00||||",
                      "|M600|76,00|30,40|0,00|45,60|0,00|0,00|45,60|0,00|0,00|0,00|0,00|45,60|",
                      "|M605|08|585601|45,60|",
                      "|M610|01|1000,00|1000,00|0,00|0,00|1000,00|7,6000|||76,00|0,00|0,00|0,00|0,00|76,00|",
                      "|M800|06|500,00|||",
                      "|M810|999|500,00|||",
                      "|M990|16|"}, Linhas)
    End Sub

    ' Block M's single record M230: counted in M990 and in its own 9900 row.
    <Fact>
    Public Sub BlocoM_registro_unico_com_9900()
        Dim Linhas = Escreve(Sub(Sped)
                                 RegSped.M001 = New Registros.RegM001 With {.IND_MOV = 0}
                                 RegSped.M230 = New Registros.RegM230 With {.CNPJ = "71111111000171", .VL_VEND = "10,00", .VL_NAO_RECEB = "10,00", .VL_CONT_DIF = "0,17", .VL_CRED_DIF = "0,00", .COD_CRED = "101"}
                                 RegSped.M990 = New Registros.RegM990
                                 Sped.GerarArquivoTexto_Bloco_M(RegSped, ContadorM200)
                                 Finalizadoras()
                                 Sped.GerarArquivoTexto_Bloco_9(RegSped, , 1, 0)
                             End Sub)
        Assert.Contains("|M990|3|", Linhas)
        ConfereContagens(Linhas)
    End Sub

    <Fact>
    Public Sub Bloco1_saldos_de_credito_do_grupo_no_mes()
        Exec("DELETE FROM CTB_APURA_PIS_COFINS_SALDO_CRED WHERE CD_GRP_ECON IN (7,8);" &
             "INSERT INTO CTB_APURA_PIS_COFINS_SALDO_CRED VALUES (1,7,3,2024,1,2024,'101',100,40,460,184);" &
             "INSERT INTO CTB_APURA_PIS_COFINS_SALDO_CRED VALUES (1,7,3,2024,2,2024,'101',50,0,230,0);" &
             "INSERT INTO CTB_APURA_PIS_COFINS_SALDO_CRED VALUES (1,7,2,2024,1,2024,'101',100,70,460,322);" &
             "INSERT INTO CTB_APURA_PIS_COFINS_SALDO_CRED VALUES (1,8,3,2024,1,2024,'101',10,10,46,46)")
        Dim Linhas = Escreve(Sub(Sped)
                                 RegSped.R1990 = New Registros.Reg1990
                                 Registro1100(7, CDate(Periodo), CDate(Fim))
                                 Registro1500(7, CDate(Periodo), CDate(Fim))
                                 Sped.GerarArquivoTexto_Bloco_1(RegSped, Contador1100, Contador1500)
                             End Sub)
        Assert.Equal({"|1100|012024|01||101|100,00|0,00|100,00|60,00|0,00|0,00|40,00|0,00|0,00|0,00|0,00|0,00|40,00|",
                      "|1500|012024|01||101|460,00|0,00|460,00|276,00|0,00|0,00|184,00|0,00|0,00|0,00|0,00|0,00|184,00|",
                      "|1990|3|"}, Linhas)
    End Sub

    ' Gerar from the button, on the sample data (group 1, branches 1 and 2, March 2024): one file with
    ' blocks 0, A, C, D, F, M, 1 and 9 in order, each x990 and 9900 count equal to the lines written and
    ' 9999 equal to the file's lines; without a carried credit balance block 1 has no movement.
    <Fact>
    Public Sub Gerar_escreve_o_arquivo_com_as_contagens_certas()
        DadosExemplo()
        Exec("UPDATE PRC_EMP SET NM_EMP = 'COMÉRCIO SÃO JOÃO'")
        Dim Linhas = Gerar()
        Assert.Contains("|COMÉRCIO SÃO JOÃO|", Linhas(0))
        Assert.Equal("0ACDFM19", String.Concat(Linhas.Select(Function(l) l(1)).Distinct()))
        ConfereContagens(Linhas)
        Assert.Contains("|M001|0|", Linhas)
        Assert.Contains("|1001|0|", Linhas)
        Assert.Contains("|9900|1100|1|", Linhas)

        Exec("DELETE FROM CTB_APURA_PIS_COFINS_SALDO_CRED")
        Linhas = Gerar()
        Assert.Equal({"|1001|1|", "|1990|2|"}, Linhas.Where(Function(l) l(1) = "1"c))
    End Sub

    ' The form's own branches of Gerar: no branch with movement, a period up to 31/10/2017 (no 0500),
    ' a till day without summary map (generation stops with its message).
    <Fact>
    Public Sub Gerar_sem_movimento_corte_do_0500_e_mapa_resumo_ausente()
        DadosExemplo()
        Assert.Equal({"", "Não há registros para estes parâmetros."}, Clica("01/01/2020", "31/01/2020"))
        Assert.Contains(Gerar(), Function(l) l.StartsWith("|0500|"))
        Exec("UPDATE EST_NF_SAI SET DT_EMI_NF = '2017-10-10'")
        Assert.DoesNotContain(Gerar("01/10/2017", "31/10/2017"), Function(l) l.StartsWith("|0500|"))
        Exec("DELETE FROM PDV_MAPA_RESUMO")
        Mensagens.Clear()
        Assert.Equal("Não foi possível gerar o arquivo. Veja Mapas resumos Não gravados em:", Clica(Periodo, Fim)(0))
        Assert.Equal({"Não existe Mapa Resumo gravado para a Filial 1, dia 15 Caixa 02    Corrija este registro para que o arquivo seja gerado."}, Mensagens)
    End Sub

    ' "Gerar Registro 0900" ticked, on the sample data's two branches: one 0900, after the last branch's
    ' records and the 0500, right before 0990, and one 9900 row a record type.
    <Fact>
    Public Sub Gerar_com_registro_0900()
        DadosExemplo()
        UI(Sub() Form.CHK_FORA_PRAZO.Checked = True)
        Try
            Dim Linhas = Gerar()
            ConfereContagens(Linhas)
            Dim Pos0990 = Array.FindIndex(Linhas, Function(l) l.StartsWith("|0990|"))
            Assert.Equal({Pos0990 - 1}, Enumerable.Range(0, Linhas.Length).Where(Function(i) Linhas(i).StartsWith("|0900|")))
            ' REG and the 14 fields of Reg0900, the period's total as field 14.
            Dim Campos = Linhas(Pos0990 - 1).Split("|"c)
            Assert.Equal(17, Campos.Length)
            Assert.Equal("580,00", Campos(14))
            Assert.StartsWith("|0500|", Linhas(Pos0990 - 2))
        Finally
            UI(Sub() Form.CHK_FORA_PRAZO.Checked = False)
        End Try
    End Sub

    ' Both branches with movement of every kind (tests/dados-duas-filiais.sql) and entries
    ' consolidated: the 0450, D100 and C491/C495 rows of 9900 count the lines of both branches.
    <Fact>
    Public Sub Gerar_duas_filiais_com_movimento_conta_cada_filial()
        DadosExemplo()
        Exec(IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../dados-duas-filiais.sql")))
        UI(Sub() Form.CHK_CONSOLID_ENT.Checked = True)
        Try
            Dim Linhas = Gerar()
            Assert.Equal(2, Linhas.Count(Function(l) l.StartsWith("|C491|")))
            ConfereContagens(Linhas)
        Finally
            UI(Sub() Form.CHK_CONSOLID_ENT.Checked = False)
        End Try
    End Sub

    Private Shared Sub DadosExemplo()
        LimpaBanco()
        Exec(IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../db/dados-exemplo.sql")))
    End Sub

    ''' <summary>Clicks Gerar for all branches of group 1 in the period and returns the form's two message lines.</summary>
    Private Shared Function Clica(ByVal Ini As String, ByVal DtFim As String) As String()
        Dim Textos As String() = Nothing
        UI(Sub()
               ' The group list as the form's Load fills it, from the rows just inserted.
               Form.LST_GRP_ECON.ValueMember = "Key" : Form.LST_GRP_ECON.DisplayMember = "Value"
               Form.LST_GRP_ECON.DataSource = New List(Of KeyValuePair(Of String, String)) From {New KeyValuePair(Of String, String)("1", "GRUPO EXEMPLO")}
               Form.LST_GRP_ECON.SelectedValue = "1"
               Form.CHK_GRP_ECON.Checked = False
               Form.CHK_GRP_ECON.Checked = True
               Form.MSK_DT_INI.Text = Ini : Form.MSK_DT_FIM.Text = DtFim
               Form.CMD_GERAR.PerformClick()
               Textos = {Form.LBL_FILIAL.Text, Form.LBL_MSG.Text}
           End Sub)
        Return Textos
    End Function

    ''' <summary>Clicks Gerar and returns the lines of the file the form names.</summary>
    Private Shared Function Gerar(Optional ByVal Ini As String = Periodo, Optional ByVal DtFim As String = Fim) As String()
        Dim Textos = Clica(Ini, DtFim)
        Assert.Equal("Arquivo gerado com sucesso.", Textos(0))
        Return IO.File.ReadAllLines(Textos(1).Replace("Local do arquivo: ", "").Replace("\", "/"), Text.Encoding.GetEncoding("ISO-8859-1"))
    End Function
End Class
