''' <summary>Block 0, the output file and block 9: the data functions as CMD_GERAR_Click calls them.</summary>
<Collection("Form")>
Public Class Bloco0Tests
    ''' <summary>
    ''' The period is typed into the form's masked date boxes in day/month/year order, and in the
    ''' expected 0000 line it shows up as 01032024 and 31032024.
    ''' </summary>
    Private Const Ini As String = "01/03/2024"
    Private Const Fim As String = "31/03/2024"

    ' Branch 41 (non-cumulative): one exit to a customer, one entry from a supplier (CPF), a till sale
    ' on a plain till and one on a SAT till; branches 42 and 43 share a CNPJ, 44 has no movement.
    Shared Sub New()
        ' The seed deletes its own rows before inserting, so the shared constructor gives the same
        ' data each time it runs. Branch 44's only note is dated 2024-04-01, which falls outside
        ' the March period. Product 4102 appears only on the entry note. Product 4101 appears on
        ' the exit note and the plain-till sale. Product 4103 appears only on the SAT-till sale
        ' (PDV_CX 2, FLAG_SAT 1).
        Exec("DELETE FROM PRC_EMP; DELETE FROM PRC_CONTABILISTA; DELETE FROM PRC_FILIAL WHERE CD_FILIAL BETWEEN 41 AND 44;" &
             "DELETE FROM EST_NF_SAI WHERE CD_FILIAL BETWEEN 41 AND 44; DELETE FROM EST_NF_SAI_IT WHERE CD_FILIAL = 41; DELETE FROM EST_NF_ENT WHERE CD_FILIAL = 41;" &
             "DELETE FROM EST_NF_ENT_IT WHERE CD_FILIAL = 41; DELETE FROM PDV_CX WHERE CD_FILIAL = 41; DELETE FROM PDV_VD WHERE CD_FILIAL = 41; DELETE FROM PDV_VD_IT WHERE CD_FILIAL = 41;" &
             "DELETE FROM GLB_MOV_OP WHERE CD_MOV_OP = 4101; DELETE FROM GLB_MOV_OP_CNT_CTB; DELETE FROM GLB_DESP_REC;" &
             "INSERT INTO PRC_EMP VALUES (1,'EMPRESA TESTE LTDA','41.111.111/0001-41','SP','3550308','');" &
             "INSERT INTO PRC_CONTABILISTA VALUES (1,'JOAO CONTADOR','123.456.789-09','SP123456','','01001-000','RUA A','10','','CENTRO','(11)5555-1234','','joao@x.com','3550308');" &
             "INSERT INTO PRC_FILIAL (CD_EMP,CD_FILIAL,NM_FILIAL,STS_FILIAL,TP_REGIME_APURAC_PIS_COFINS,CGC,UF,IE,CD_MUN_IBGE) VALUES (1,41,'LOJA 41',0,0,'41.111.111/0001-41','SP','111.222.333.444','3550308');" &
             "INSERT INTO PRC_FILIAL (CD_EMP,CD_FILIAL,NM_FILIAL,STS_FILIAL,TP_REGIME_APURAC_PIS_COFINS,CGC) VALUES (1,42,'LOJA 42',0,0,'42000000000142');" &
             "INSERT INTO PRC_FILIAL (CD_EMP,CD_FILIAL,NM_FILIAL,STS_FILIAL,TP_REGIME_APURAC_PIS_COFINS,CGC) VALUES (1,43,'LOJA 43',0,1,'42000000000142');" &
             "INSERT INTO PRC_FILIAL (CD_EMP,CD_FILIAL,NM_FILIAL,STS_FILIAL,TP_REGIME_APURAC_PIS_COFINS,CGC) VALUES (1,44,'LOJA 44',0,0,'44000000000144');" &
             "DELETE FROM EST_CLIENTE WHERE CD_CLI = 4101; DELETE FROM EST_FORNECEDOR WHERE CD_FORN = 4102; DELETE FROM GLB_NT_OP WHERE CD_NT_OP IN (4101,4102);" &
             "DELETE FROM EST_PRODUTO WHERE CD_PROD BETWEEN 4101 AND 4103; DELETE FROM GLB_INF_COMPL;" &
             "INSERT INTO EST_CLIENTE VALUES (4101,'CLIENTE UM','41.222.222/0001-22','','3550308','','RUA B','20','','VILA','');" &
             "INSERT INTO EST_FORNECEDOR (CD_FORN,NM_FORN,CGC,CD_MUN_IBGE,ENDERECO,NUMERO,BAIRRO) VALUES (4102,'FORNECEDOR DOIS','123.456.789-09','3550308','RUA C','30','BAIRRO');" &
             "INSERT INTO GLB_NT_OP (CD_NT_OP,CFOP,NM_NT_OP) VALUES (4101,'5102','VENDA'); INSERT INTO GLB_NT_OP (CD_NT_OP,CFOP,NM_NT_OP) VALUES (4102,'1102','COMPRA');" &
             "INSERT INTO EST_PRODUTO (CD_PROD,DS_PROD,NCM,COD_BARRA,TP_ITEM) VALUES (4101,'ARROZ','10063021','7891234567890','00');" &
             "INSERT INTO EST_PRODUTO (CD_PROD,DS_PROD,NCM,TP_ITEM) VALUES (4102,'FEIJAO','07133319','00'); INSERT INTO EST_PRODUTO (CD_PROD,DS_PROD,NCM,TP_ITEM) VALUES (4103,'CAFE','09012100','00');" &
             "INSERT INTO GLB_INF_COMPL VALUES (41,'OBS TESTE'); INSERT INTO GLB_MOV_OP (CD_MOV_OP,TP_MOV,TP_MOV_OP_TRANSA,STS_MOV,FLAG_NAO_GERAR_ARQ_SPED) VALUES (4101,0,1,0,0);" &
             "INSERT INTO GLB_DESP_REC VALUES (4101,'3.1.01','RECEITA VENDAS',1,'2024-01-01','04','A',3); INSERT INTO GLB_MOV_OP_CNT_CTB VALUES (4101,4101);" &
             "INSERT INTO EST_NF_SAI (CD_EMP,CD_FILIAL,CD_NF,NF_NF,CD_NT_MOV,CD_CLI,DT_EMI_NF,STS_NF,CD_INF_COMPL) VALUES (1,41,1,100,4101,4101,'2024-03-10',0,41);" &
             "INSERT INTO EST_NF_SAI (CD_EMP,CD_FILIAL,CD_NF,NF_NF,CD_NT_MOV,DT_EMI_NF,STS_NF) VALUES (1,42,1,1,4101,'2024-03-10',0); INSERT INTO EST_NF_SAI (CD_EMP,CD_FILIAL,CD_NF,NF_NF,CD_NT_MOV,DT_EMI_NF,STS_NF) VALUES (1,43,1,1,4101,'2024-03-11',0);" &
             "INSERT INTO EST_NF_SAI (CD_EMP,CD_FILIAL,CD_NF,NF_NF,CD_NT_MOV,DT_EMI_NF,STS_NF) VALUES (1,44,1,1,4101,'2024-04-01',0);" &
             "INSERT INTO EST_NF_SAI_IT (CD_EMP,CD_FILIAL,CD_NF,CD_IT,CD_PROD,CD_NT_OP,VLR_TOT_IT,VLR_PIS,VLR_COFINS) VALUES (1,41,1,1,4101,4101,100,1.65,7.6);" &
             "INSERT INTO EST_NF_ENT (CD_EMP,CD_FILIAL,CD_NF,NF_NF,CD_FORN,DT_ENT) VALUES (1,41,1,7,4102,'2024-03-05');" &
             "INSERT INTO EST_NF_ENT_IT (CD_EMP,CD_FILIAL,CD_NF,CD_IT,CD_PROD,CD_NT_OP,VLR_TOT_IT) VALUES (1,41,1,1,4102,4102,50);" &
             "INSERT INTO PDV_CX (CD_EMP,CD_FILIAL,CD_CX,FLAG_SAT) VALUES (1,41,1,0); INSERT INTO PDV_CX (CD_EMP,CD_FILIAL,CD_CX,FLAG_SAT) VALUES (1,41,2,1);" &
             "INSERT INTO PDV_VD (CD_EMP,CD_FILIAL,CD_VD,DT_VD,CD_CX,ST_VD) VALUES (1,41,1,'2024-03-12',1,0); INSERT INTO PDV_VD (CD_EMP,CD_FILIAL,CD_VD,DT_VD,CD_CX,ST_VD) VALUES (1,41,2,'2024-03-12',2,0);" &
             "INSERT INTO PDV_VD_IT (CD_EMP,CD_FILIAL,CD_VD,DT_VD,CD_IT,CD_PROD,ST_IT,VLR_TOT_IT) VALUES (1,41,1,'2024-03-12',1,4101,1,30);" &
             "INSERT INTO PDV_VD_IT (CD_EMP,CD_FILIAL,CD_VD,DT_VD,CD_IT,CD_PROD,ST_IT,VLR_TOT_IT) VALUES (1,41,2,'2024-03-12',1,4103,1,20)")
        ' The form opens only after the seed has run, so everything it loads already sees these
        ' rows.
        AbreForm()
    End Sub

    ''' <summary>Block 0 of branch 41 then block 9, in the form's order, through Util.CriaArquivo; returns the file's lines.</summary>
    Private Shared Function GeraArquivo() As String()
        ' This path is where the file is read back, so it has to match what Util.CriaArquivo
        ' builds from Fim and NomeFilial. Otherwise ReadAllLines finds no file.
        Dim Caminho = IO.Path.Combine("C:", "SpedPisCofins", "SpedContribuicoes_loja 41_03_2024.txt")
        ' Every step that touches the form or the shared module state runs inside UI.
        UI(Sub()
               Form.MSK_DT_INI.Text = Ini : Form.MSK_DT_FIM.Text = Fim
               Dim Sped As New SpedPisCofins
               ' The 0150/0200/0400/0500 counters are shared state passed into the block 0 writer.
               ' They are reset so counts from an earlier test do not carry into this file.
               Contador0150 = 0 : Contador0200 = 0 : Contador0400 = 0 : Contador0500 = 0
               ' Registro0500_conta_reduzida_move_CodCta changes CodCta and CodCtaReduzida, so
               ' both are put back to their defaults before the 0500 lines are built.
               CodCta = "" : CodCtaReduzida = False
               RegSped = New Escrituracao_PisCofins_Digital()
               Empresa(1, CDate(Fim), "41")
               ' The file is created after Empresa has run and before the first block 0 write,
               ' because every GerarArquivoTexto call writes into Util.arquivo.
               Util.CriaArquivo(Fim, NomeFilial)
               Contabilista(1)
               Sped.GerarArquivoTexto_Bloco_0(RegSped)
               ' RegSped is replaced between writes, so each call only gets the records filled
               ' since the previous call.
               RegSped = New Escrituracao_PisCofins_Digital()
               Estabelecimentos(1, 41, CDate(Ini), CDate(Fim))
               ' The 0150 participants are built from the customer on the exit note and the
               ' supplier on the entry note.
               RsRegC = Clientes("41", CDate(Ini), CDate(Fim), 0, 0)
               Natureza("41", CDate(Ini), CDate(Fim), 0)
               Produtos("41", CDate(Ini), CDate(Fim), 0, 0)
               Informacao_Complementar_0450("41", CDate(Ini), CDate(Fim))
               RegSped.R0190 = New Registros.Reg0190 With {.UNID = "01", .DESCR = "UN"}
               PlanoCntContabeis("41", CDate(Ini), CDate(Fim), 0)
               Sped.GerarArquivoTexto_Bloco_0(RegSped, "", 0, 1, Contador0150, Contador0200, Contador0400, Contador0500)
               ' This third call carries only R0990, so it writes only the block-closing line. Its
               ' count of 16 in the expected output covers every block 0 line from 0000 through
               ' 0990.
               RegSped = New Escrituracao_PisCofins_Digital() With {.R0990 = New Registros.Reg0990}
               Sped.GerarArquivoTexto_Bloco_0(RegSped, "", 0, 1)
               RegSped = New Escrituracao_PisCofins_Digital()
               Finalizadoras()
               ValorContador(1, 1)
               Sped.GerarArquivoTexto_Bloco_9(RegSped, , 1, 0)
               ' The file is closed before returning so its contents are flushed before
               ' ReadAllLines opens it.
               Util.arquivo.Close()
           End Sub)
        Return IO.File.ReadAllLines(Caminho)
    End Function

    <Fact>
    Public Sub Bloco0_da_filial_no_arquivo()
        Dim Linhas = GeraArquivo()
        ' Punctuation is stripped from documents and phone numbers, for example
        ' '41.111.111/0001-41' becomes 41111111000141 and '(11)5555-1234' becomes 1155551234.
        ' Participant codes get C or F in front of the customer or supplier code. The supplier's
        ' CPF lands in the CPF field, leaving the CNPJ field empty. The field before the last in
        ' each 0200 line is the first two digits of the NCM, for example 10063021 gives 10.
        Assert.Equal({"|0000|006|0|||01032024|31032024|EMPRESA TESTE LTDA|41111111000141|SP|3550308||00|2|",
                      "|0001|0|",
                      "|0100|JOAO CONTADOR|12345678909|SP123456||01001000|RUA A|10||CENTRO|1155551234||joao@x.com|3550308|",
                      "|0110|1|1|1||",
                      "|0140|41|LOJA 41|41111111000141|SP|111222333444|3550308|||",
                      "|0150|C4101|CLIENTE UM|01058|41222222000122|||3550308||RUA B|20||VILA|",
                      "|0150|F4102|FORNECEDOR DOIS|01058||12345678909||3550308||RUA C|30||BAIRRO|",
                      "|0190|01|UN|",
                      "|0200|4101|ARROZ|7891234567890||01|00|10063021||10|||",
                      "|0200|4102|FEIJAO|||01|00|07133319||07|||",
                      "|0200|4103|CAFE|||01|00|09012100||09|||",
                      "|0400|4101|VENDA|",
                      "|0400|4102|COMPRA|",
                      "|0450|41|OBS TESTE|",
                      "|0500|01012024|04|A|3|3.1.01|RECEITA VENDAS|||",
                      "|0990|16|"}, Linhas.Take(16).ToArray())
        ' No C, D, F, M or other block is written in GeraArquivo, so the line right after 0990
        ' opens block 9.
        Assert.Equal("|9001|0|", Linhas(16))
    End Sub

    <Fact>
    Public Sub Bloco9_conta_cada_registro_e_o_arquivo()
        ConfereContagens(GeraArquivo())
    End Sub

    ' A caller fills the records itself (two branches, one account) and one call of
    ' GerarArquivoTexto_Todos_Blocos writes the whole file.
    <Fact>
    Public Sub TodosBlocos_escreve_o_arquivo_inteiro_com_as_contagens_certas()
        ' Unlike GeraArquivo, this lambda fills RegSped by hand instead of reading the database.
        Dim Linhas = Escreve(Ini, Fim, Sub(Sped)
                                           RegSped.R0000 = New Registros.Reg0000 With {.COD_VER = "006", .TIPO_ESCRIT = "0", .IND_SIT_ESP = "", .NUM_REC_ANTERIOR = "", .DT_INI = "01032024", .DT_FIN = "31032024",
                                               .NOME = "EMPRESA", .CNPJ = "41111111000141", .UF = "SP", .COD_MUN = "3550308", .SUFRAMA = "", .IND_NAT_PJ = "00", .IND_ATIV = "2"}
                                           RegSped.R0001 = New Registros.Reg0001 With {.IND_MOV = "0"}
                                           RegSped.R0500.Add(New Registros.Reg0500 With {.DT_ALT = "01012024", .COD_NAT_CC = "04", .IND_CTA = "A", .NIVEL = "3", .COD_CTA = "3.1.01", .NOME_CTA = "RECEITA", .COD_CTA_REF = "", .CNPJ_EST = ""})
                                           RegSped.R0990 = New Registros.Reg0990
                                           RegSped.C001 = New Registros.RegC001 With {.IND_MOV = 0}
                                           For Each Filial In {41, 42}
                                               ' The CNPJ is built by string concatenation, so
                                               ' branch 41 gives "41111111000100".
                                               RegSped.C010.Add(New Registros.RegC010 With {.CNPJ = Filial & "111111000100", .IND_ESCRI = 2, .COD_FILIAL = Filial})
                                           Next
                                           RegSped.C990 = New Registros.RegC990
                                           Finalizadoras()
                                           ' A single call writes every block, using what the
                                           ' lambda put in RegSped.
                                           Sped.GerarArquivoTexto_Todos_Blocos(RegSped, "", 1, 2, 0, 0, 0, 0)
                                       End Sub)
        ' The 0500 line keeps the account name exactly as set here, and the empty COD_CTA_REF and
        ' CNPJ_EST become empty fields.
        Assert.Contains("|0500|01012024|04|A|3|3.1.01|RECEITA|||", Linhas)
        ConfereContagens(Linhas)
    End Sub

    <Fact>
    Public Sub Filiais_com_movimento_e_agrupamento_por_cnpj()
        Dim Rs As New DataSet
        UI(Sub()
               Try
                   ' AgrupaFiliais is shared state. The Finally block sets it back to 0 so later
                   ' tests run without grouping even if an assertion fails.
                   AgrupaFiliais = 0
                   ' PesquisaRegistros leaves its query in SqlFil, and RetornaRegistro runs that
                   ' query into Rs.
                   PesquisaRegistros(CDate(Ini), CDate(Fim), "42,43,44", 0)
                   RetornaRegistro(Rs, SqlFil)
                   ' Branch 44 is missing because it has no note in March. The second field comes
                   ' from TP_REGIME_APURAC_PIS_COFINS, which was seeded as 0 for 42 and 1 for 43.
                   Assert.Equal({"42|0", "43|1"}, Rs.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) r("cd_filial").ToString & "|" & r("REGIME_APURAC").ToString).ToArray())
                   AgrupaFiliais = 1
                   PesquisaRegistros(CDate(Ini), CDate(Fim), "42,43,44", 1)
                   RetornaRegistro(Rs, SqlFil)
                   ' Branches 42 and 43 share CGC '42000000000142', so grouping folds them into
                   ' one row.
                   Assert.Equal(1, Rs.Tables(0).Rows.Count)
                   Assert.Equal("42,43", BuscaFiliaisAgrupadas(Rs.Tables(0).Rows(0)("CGC").ToString))
                   ' For this pair, branch 42 is the one recorded as the group's representative.
                   Assert.Equal(42, FiliL_Rep_Agrup)
               Finally
                   AgrupaFiliais = 0
               End Try
           End Sub)
    End Sub

    <Fact>
    Public Sub Produtos_das_vendas_sat_conforme_retira_e_inclui()
        Dim Codigos = Function(Retira As Integer, Inclui As Integer) As String()
                          ' R is declared outside UI so the lambda can hand the codes back to the
                          ' caller.
                          Dim R As String() = Nothing
                          UI(Sub()
                                 RegSped = New Escrituracao_PisCofins_Digital()
                                 Produtos("41", CDate(Ini), CDate(Fim), 0, 1, Retira, Inclui)
                                 R = RegSped.R0200.Select(Function(p) p.COD_ITEM).ToArray()
                             End Sub)
                          Return R
                      End Function
        ' 4102 never appears in any of the three cases, since it is only on the entry note.
        ' Passing 1 as the retira flag (second-to-last argument) drops 4103, which is sold only on
        ' the SAT till. Passing 1 as the inclui flag (last argument) adds it back.
        Assert.Equal({"4101", "4103"}, Codigos(0, 0))
        Assert.Equal({"4101"}, Codigos(1, 0))
        Assert.Equal({"4101", "4103"}, Codigos(1, 1))
    End Sub

    <Fact>
    Public Sub Registro0900_com_as_receitas_do_periodo()
        UI(Sub()
               Form.MSK_DT_INI.Text = Ini : Form.MSK_DT_FIM.Text = Fim
               RegSped = New Escrituracao_PisCofins_Digital()
               Empresa(1, CDate(Fim), "41")
               GeraRegistro0900("41", CDate(Ini), CDate(Fim))
               ' This pair of calls is expected to leave R0000 as Nothing and fill only R0900.
               Assert.Null(RegSped.R0000)
               ' Amounts come out as text with a comma decimal separator and two decimals.
               Assert.Equal("150,00", RegSped.R0900.REC_TOTAL_BLOCO_C)
               Assert.Equal("150,00", RegSped.R0900.REC_TOTAL_PERIODO)
           End Sub)
    End Sub

    <Fact>
    Public Sub Registro0500_conta_reduzida_move_CodCta()
        UI(Sub()
               Form.MSK_DT_FIM.Text = Fim
               RegSped = New Escrituracao_PisCofins_Digital()
               ' With CodCtaReduzida True, the account code 3.1.01 is expected to be swapped for
               ' the value in GLB_DESP_REC's first column, 4101. That swap shows up both in the
               ' 0500 record and in CodCta.
               CodCta = "3.1.01" : CodCtaReduzida = True
               PlanoCntContabeis("41", CDate(Ini), CDate(Fim), 0)
               Assert.Equal("4101", RegSped.R0500.Single().COD_CTA)
               Assert.Equal("4101", CodCta)
               ' Both values are restored here, and GeraArquivo also resets them before building
               ' its own 0500 lines.
               CodCtaReduzida = False : CodCta = ""
           End Sub)
    End Sub
End Class
