''' <summary>Blocks A and C: the data functions as CMD_GERAR_Click calls them, written by the block writers.</summary>
<Collection("Form")>
Public Class BlocoACTests
    ''' <summary>
    ''' Period bounds go through CDate into each data function and as text into Escreve. The
    ''' expected lines render them as 01032024 and 31032024, so every March row is inside the
    ''' period.
    ''' </summary>
    Private Const Periodo As String = "01/03/2024"
    Private Const Fim As String = "31/03/2024"
    ''' <summary>
    ''' The {0} placeholder takes ENT or SAI, so one column list serves both item tables. Each value
    ''' tuple below must follow this column order.
    ''' </summary>
    Private Const It As String = "INSERT INTO EST_NF_{0}_IT (CD_EMP, CD_FILIAL, CD_NF, CD_IT, CD_PROD, CD_NT_OP, QTD, VLR_TOT_IT, VLR_DESC_IT, CST_ICMS, VLR_BASE_ICMS, ALIQ_ICMS, VLR_ICMS, VLR_IPI, CST_PIS, VLR_BASE_PIS, ALIQ_PIS, VLR_PIS, CST_COFINS, VLR_BASE_COFINS, ALIQ_COFINS, VLR_COFINS) VALUES "
    ''' <summary>
    ''' Sai, Vd and VdIt are bare INSERT prefixes. Each is concatenated with one parenthesised
    ''' tuple, so a tuple must list its values in exactly the column order shown.
    ''' </summary>
    Private Const Sai As String = "INSERT INTO EST_NF_SAI (CD_EMP, CD_FILIAL, CD_NF, NF_NF, CD_NF_SERIE, CD_NT_MOV, CD_CLI, DT_EMI_NF, STS_NF, CHV_NFE, TP_PGTO, VLR_TOT_NF, VLR_DESC, VLR_ISS) VALUES "
    Private Const Vd As String = "INSERT INTO PDV_VD (CD_EMP, CD_FILIAL, CD_VD, DT_VD, CD_CX, ST_VD, NR_DOC, SERIE, CHV_DOC) VALUES "
    Private Const VdIt As String = "INSERT INTO PDV_VD_IT (CD_EMP, CD_FILIAL, CD_VD, DT_VD, CD_IT, CD_PROD, ST_IT, QTD, VLR_TOT_IT, VLR_DESC_IT, CFOP, CST_PIS, VLR_BASE_PIS, ALIQ_PIS, VLR_PIS, CST_COFINS, VLR_BASE_COFINS, ALIQ_COFINS, VLR_COFINS) VALUES "

    ' Branch 51 in March: an entry invoice, an exit invoice, an NFC-e with two items, an ECF till day
    ' with its summary map and a SAT sale; branch 52 an exit invoice; branch 53 a service invoice and an RPS.
    Shared Sub New()
        ' The form is opened before seeding because the data functions under test read its
        ' controls; the NFC-e test ticks CHK_CONS_FINAL_NFCE and gets a different C100.
        AbreForm()
        ' The deletes run first, keyed only by the codes 51 to 53 and 59 used here, so the inserts
        ' cannot meet rows left by an earlier run. Worked taxes: the entry item has base 1000, so
        ' PIS is 1000 × 1.65% = 16.5 and COFINS is 1000 × 7.6% = 76. The second NFC-e item has
        ' total 50 and discount 5, so its base is 45 and PIS is 0.74.
        Exec("DELETE FROM GLB_MOV_OP WHERE CD_MOV_OP IN (51,52); DELETE FROM GLB_NT_OP WHERE CD_NT_OP IN (51,52);" &
             "DELETE FROM EST_PRODUTO WHERE CD_PROD IN (51,52,53); DELETE FROM EST_FORNECEDOR WHERE CD_FORN = 59;" &
             "DELETE FROM EST_NF_SERIE WHERE CD_NF_SERIE = 51; DELETE FROM EST_NF_ENT WHERE CD_FILIAL = 51;" &
             "DELETE FROM EST_NF_ENT_IT WHERE CD_FILIAL = 51; DELETE FROM EST_NF_SAI WHERE CD_FILIAL IN (51,52,53);" &
             "DELETE FROM EST_NF_SAI_IT WHERE CD_FILIAL IN (51,52,53); DELETE FROM PDV_CX WHERE CD_FILIAL IN (51,53);" &
             "DELETE FROM PDV_VD WHERE CD_FILIAL IN (51,53); DELETE FROM PDV_VD_IT WHERE CD_FILIAL IN (51,53);" &
             "DELETE FROM PDV_MAPA_RESUMO WHERE CD_FILIAL = 51; DELETE FROM EST_RPS WHERE CD_FILIAL = 53;" &
             "DELETE FROM PDV_VD_IT_EST_RPS WHERE CD_FILIAL = 53;" &
             "INSERT INTO GLB_MOV_OP (CD_MOV_OP, TP_MOV, FLAG_NAO_GERAR_ARQ_SPED) VALUES (51,0,0);" &
             "INSERT INTO GLB_MOV_OP (CD_MOV_OP, TP_MOV, FLAG_NAO_GERAR_ARQ_SPED) VALUES (52,32,0);" &
             "INSERT INTO GLB_NT_OP (CD_NT_OP, CFOP) VALUES (51,'1102'); INSERT INTO GLB_NT_OP (CD_NT_OP, CFOP) VALUES (52,'5102');" &
             "INSERT INTO EST_PRODUTO (CD_PROD, DS_PROD, NCM, UNID) VALUES (51,'ARROZ','10063021','KG');" &
             "INSERT INTO EST_PRODUTO (CD_PROD, DS_PROD, NCM, UNID) VALUES (52,'FEIJAO','05133319','KG');" &
             "INSERT INTO EST_PRODUTO (CD_PROD, DS_PROD) VALUES (53,'CONSERTO');" &
             "INSERT INTO EST_FORNECEDOR (CD_FORN, CGC) VALUES (59,'11.111.111/0001-91');" &
             "INSERT INTO EST_NF_SERIE (CD_EMP, CD_NF_SERIE, SERIE, MODELO) VALUES (1,51,'1','55');" &
             "INSERT INTO EST_NF_ENT (CD_EMP, CD_FILIAL, CD_NF, NF_NF, SERIE, MODELO, CD_NT_MOV, CD_FORN, DT_EMI, DT_ENT, CHV_NFE, TP_PGTO, VLR_TOT_NF, VLR_DESC) VALUES (1,51,1,100,'1','55',51,59,'2024-03-04','2024-03-05','K1',1,1000,0);" &
             String.Format(It, "ENT") & "(1,51,1,1,51,51,100,1000,0,'000',1000,12,120,0,'50',1000,1.65,16.5,'50',1000,7.6,76);" &
             Sai & "(1,51,2,200,51,51,5,'2024-03-10',0,'K2',0,500,0,0);" & String.Format(It, "SAI") & "(1,51,2,1,52,52,10,500,0,'000',500,18,90,0,'01',500,1.65,8.25,'01',500,7.6,38);" &
             Sai & "(1,52,3,201,51,51,6,'2024-03-11',0,'K4',0,300,0,0);" & String.Format(It, "SAI") & "(1,52,3,1,51,52,5,300,0,'000',300,18,54,0,'01',300,1.65,4.95,'01',300,7.6,22.8);" &
             Sai & "(1,53,4,600,51,52,5,'2024-03-18',0,'',0,200,0,10);" & String.Format(It, "SAI") & "(1,53,4,1,53,52,1,200,0,'',0,0,0,0,'01',200,1.65,3.3,'01',200,7.6,15.2);" &
             "INSERT INTO PDV_CX (CD_EMP, CD_FILIAL, CD_CX, FLAG_NFCE, FLAG_SAT, CX_IMPORTACAO, ECF_MOD, ECF_FAB, NR_SAT) VALUES (1,51,1,1,0,0,NULL,NULL,NULL);" &
             "INSERT INTO PDV_CX (CD_EMP, CD_FILIAL, CD_CX, FLAG_NFCE, FLAG_SAT, CX_IMPORTACAO, ECF_MOD, ECF_FAB, NR_SAT) VALUES (1,51,2,0,0,0,'MP-4200','BE0001',NULL);" &
             "INSERT INTO PDV_CX (CD_EMP, CD_FILIAL, CD_CX, FLAG_NFCE, FLAG_SAT, CX_IMPORTACAO, ECF_MOD, ECF_FAB, NR_SAT) VALUES (1,51,3,0,1,0,NULL,NULL,'900001');" &
             Vd & "(1,51,1,'2024-03-12',1,0,300,'2','K3');" & VdIt & "(1,51,1,'2024-03-12',1,52,1,2,100,0,'5102','01',100,1.65,1.65,'01',100,7.6,7.6);" &
             VdIt & "(1,51,1,'2024-03-12',2,51,1,1,50,5,'5102','01',45,1.65,0.74,'01',45,7.6,3.42);" &
             Vd & "(1,51,2,'2024-03-15',2,0,400,NULL,NULL);" & VdIt & "(1,51,2,'2024-03-15',1,51,1,3,30,0,'5102','01',30,1.65,0.5,'01',30,7.6,2.28);" &
             "INSERT INTO PDV_MAPA_RESUMO (CD_EMP, CD_FILIAL, DT_ECF, CD_CX, CRO, CRZ, NUM_COO_FIN, GT_FIN, VL_BRT) VALUES (1,51,'2024-03-15',2,1,10,400,10000,30);" &
             Vd & "(1,51,3,'2024-03-16',3,0,500,'1','K5');" & VdIt & "(1,51,3,'2024-03-16',1,52,1,1,20,0,'5102','01',20,1.65,0.33,'01',20,7.6,1.52);" &
             Vd & "(1,53,5,'2024-03-20',9,0,0,NULL,NULL);" & VdIt & "(1,53,5,'2024-03-20',1,53,1,1,80,0,'5933','01',80,1.65,1.32,'01',80,7.6,6.08);" &
             "INSERT INTO EST_RPS (CD_EMP, CD_FILIAL, ID, NR_RPS, SERIE, DT_COMP, CD_CLI) VALUES (1,53,1,700,'A','2024-03-20',8);" &
             "INSERT INTO PDV_VD_IT_EST_RPS (CD_EMP, CD_FILIAL, CD_VD, CD_IT, ID) VALUES (1,53,5,1,1)")
    End Sub

    ''' <summary>Block C of branch 51 as CMD_GERAR_Click builds it, with the given consolidation boxes.</summary>
    Private Shared Function BlocoC(ByVal ConsolidaEnt As Boolean, ByVal ConsolidaSai As Boolean) As String()
        ' The block is written in three calls: C001 alone, then the branch records, then C990
        ' alone. RegSped is replaced between calls so no record is written twice. The final C990
        ' still reports the lines of all three calls: 15 in the unconsolidated case.
        Return Escreve(Periodo, Fim, Sub(Sped)
                           RegSped.C001 = New Registros.RegC001 With {.IND_MOV = 0}
                           Sped.GerarArquivoTexto_Bloco_C(RegSped, "", 0, 1)
                           ' A fresh RegSped drops C001, so the second call writes only what the
                           ' data functions add.
                           RegSped = New Escrituracao_PisCofins_Digital()
                           FiliL_Rep_Agrup = 51
                           ' IND_ESCRI is 1 when either consolidation box is ticked and 2
                           ' otherwise, which the expected C010 lines show as |1| and |2|.
                           RegSped.C010.Add(New Registros.RegC010 With {.CNPJ = "51111111000151", .IND_ESCRI = If(ConsolidaEnt Or ConsolidaSai, 1, 2), .COD_FILIAL = 51})
                           ' The last argument of Notas_Bloco_C_100 is 0 for entries and 1 for
                           ' exits; the expected C100 lines begin with that same indicator.
                           If ConsolidaEnt Then Notas_Bloco_C_190("51", CDate(Periodo), CDate(Fim)) Else Notas_Bloco_C_100("51", CDate(Periodo), CDate(Fim), 0)
                           ' With exits consolidated only C180 is produced. NFC-e, ECF, C500 and
                           ' C860 are not called at all in that branch.
                           If ConsolidaSai Then
                               Notas_Bloco_C_180("51", CDate(Periodo), CDate(Fim))
                           Else
                               Notas_Bloco_C_100("51", CDate(Periodo), CDate(Fim), 1)
                               Notas_Bloco_C_100_NFC_e("51", CDate(Periodo), CDate(Fim), 0, 0)
                               ' The entry box also chooses between C490 and C400 for the ECF day,
                               ' as the SAT test checks with BlocoC(True, False).
                               If ConsolidaEnt Then RegistrosECF_C490("51", CDate(Periodo), CDate(Fim)) Else RegistrosECF_C400("51", CDate(Periodo), CDate(Fim))
                               Notas_Bloco_C_500("51", CDate(Periodo), CDate(Fim))
                               Notas_Bloco_C_860("51", CDate(Periodo), CDate(Fim))
                           End If
                           Sped.GerarArquivoTexto_Bloco_C(RegSped, "", 0, 1, , , , , contadorC491, ContadorC495)
                           ' This RegSped holds only C990, so the third call writes just the
                           ' closing line.
                           RegSped = New Escrituracao_PisCofins_Digital() With {.C990 = New Registros.RegC990}
                           Sped.GerarArquivoTexto_Bloco_C(RegSped, "", 0, 1)
                       End Sub)
    End Function

    <Fact>
    Public Sub BlocoC_documentos_da_filial()
        ' Worked NFC-e: the items are 100 with no discount and 50 with discount 5. That gives 150
        ' of goods, 5 of discount and VL_DOC 145. PIS is 1.65 + 0.74 = 2.39 and COFINS is 7.6 +
        ' 3.42 = 11.02; C175 carries the same totals for CFOP 5102. Branch 52's invoice 201 and
        ' branch 53's service invoice must not appear here.
        Assert.Equal({"|C001|0|", "|C010|51111111000151|2|",
                      "|C100|0|1|F59|55|00|1|100|K1|04032024|05032024|1000,00|1|0,00|0,00|1000,00|9|0,00|0,00|0,00|1000,00|120,00|0,00|0,00|0,00|16,50|76,00|0,00|0,00|",
                      "|C170|1|51|ARROZ|100,00000|KG|1000,00|0,00|0|000|1102|51|1000,00|12,00|120,00|0,00|0,00|0,00|0|||0,00|0,00|0,00|50|1000,00|1,6500|||16,50|50|1000,00|7,6000|||76,00||",
                      "|C100|1|0|C5|55|00|1|200|K2|10032024|10032024|500,00|0|0,00|0,00|500,00|9|0,00|0,00|0,00|500,00|90,00|0,00|0,00|0,00|8,25|38,00|0,00|0,00|",
                      "|C170|1|52|FEIJAO|10,00000|KG|500,00|0,00|0|000|5102|52|500,00|18,00|90,00|0,00|0,00|0,00|0|||0,00|0,00|0,00|01|500,00|1,6500|||8,25|01|500,00|7,6000|||38,00||",
                      "|C100|1|0||65|00|2|300|K3|12032024|12032024|145,00|0|5,00|0,00|150,00|9|0,00|0,00|0,00|0,00|0,00|0,00|0,00|0,00|2,39|11,02|0,00|0,00|",
                      "|C175|5102|150,00|5,00|01|145,00|1,6500|||2,39|01|145,00|7,6000|||11,02|||",
                      "|C400|2D|MP-4200|BE0001|2|", "|C405|15032024|1|10|400|10000,00|30,00|",
                      "|C481|01|30,00|30,00|1,6500|||0,50|51||", "|C485|01|30,00|30,00|7,6000|||2,28|51||",
                      "|C860|59|900001|16032024|500|500|", "|C870|52|5102|20,00|0,00|01|20,00|1,6500|0,33|01|20,00|7,6000|1,52||",
                      "|C990|15|"}, BlocoC(False, False))
        ' Consolidated entries and exits: C190 and C180 families by item instead of the documents.
        Assert.Equal({"|C001|0|", "|C010|51111111000151|1|",
                      "|C180|55|01032024|31032024|52|05133319||500,00|", "|C181|01|5102|500,00|0,00|500,00|1,6500|||8,25||",
                      "|C185|01|5102|500,00|0,00|500,00|7,6000|||38,00||",
                      "|C190|55|01032024|31032024|51|10063021||1000|", "|C191|11111111000191|50|1102|1000,00|0,00|1000,00|1,6500|||16,50||",
                      "|C195|11111111000191|50|1102|1000,00|0,00|1000,00|7,6000|||76,00||", "|C990|9|"}, BlocoC(True, True))
    End Sub

    ' Only "Inclui vendas Sat" without "Retira vendas Sat" adds the SAT sale (model 59) to the NFC-e;
    ' with "Consolidar entradas" the ECF day goes to C490 instead of C400.
    <Fact>
    Public Sub BlocoC_vendas_sat_e_ecf_consolidado()
        ' Each case is the two flag arguments and the expected C100 count; only 0 then 1 yields
        ' the SAT sale as a second C100. That case runs last, so the assertion after the loop can
        ' read RegSped.C100(1).
        For Each Caso In {({0, 0}, 1), ({1, 0}, 1), ({1, 1}, 1), ({0, 1}, 2)}
            UI(Sub()
                   ' RegSped is reset inside each case so counts do not accumulate across cases.
                   RegSped = New Escrituracao_PisCofins_Digital() : FiliL_Rep_Agrup = 51
                   Notas_Bloco_C_100_NFC_e("51", CDate(Periodo), CDate(Fim), Caso.Item1(0), Caso.Item1(1))
               End Sub)
            Assert.Equal(Caso.Item2, RegSped.C100.Count)
        Next
        ' The SAT sale keeps model 59, NR_DOC 500 and key K5. Its item of 20 gives PIS 20 × 1.65%
        ' = 0.33.
        Assert.Equal({"59", "500", "K5", "20,00", "0,33"}, {RegSped.C100(1).COD_MOD, RegSped.C100(1).NUM_DOC, RegSped.C100(1).CHV_NFE, RegSped.C100(1).VL_DOC, RegSped.C100(1).C170(0).VL_PIS})
        ' "Consumidor final" ticked: the NFC-e without the client's CPF/CNPJ goes without participant.
        UI(Sub()
               ' The checkbox is restored in Finally so later tests in the Form collection see it
               ' unticked even if the call throws.
               Form.CHK_CONS_FINAL_NFCE.Checked = True
               Try
                   RegSped = New Escrituracao_PisCofins_Digital()
                   Notas_Bloco_C_100_NFC_e("51", CDate(Periodo), CDate(Fim), 0, 0)
               Finally
                   Form.CHK_CONS_FINAL_NFCE.Checked = False
               End Try
           End Sub)
        ' With flags 0 and 0 only the NFC-e is read, so Single holds, and its COD_PART must be
        ' empty.
        Assert.Equal("", RegSped.C100.Single().COD_PART)
        ' Entries consolidated and exits not: the ECF day goes through RegistrosECF_C490. C491 and
        ' C495 carry the same base 30, PIS 0.50 and COFINS 2.28 as C481 and C485 in the
        ' unconsolidated output.
        Dim Linhas = BlocoC(True, False)
        Assert.Equal({"|C490|01032024|31032024|2D|", "|C491|51|01|5102|30,00|30,00|1,6500|||0,50||", "|C495|51|01|5102|30,00|30,00|7,6000|||2,28||"},
                     Linhas.Where(Function(l) l.StartsWith("|C4")).ToArray)
        ' Consolidated entries must leave no entry C100, which is the only C100 whose first field
        ' is 0.
        Assert.DoesNotContain(Linhas, Function(l) l.StartsWith("|C100|0|"))
    End Sub

    <Fact>
    Public Sub BlocoA_nota_de_servico_e_rps()
        ' Branch 53 yields two A100. The service invoice 600 carries VLR_ISS 10 in its last field.
        ' RPS 700 of series A is tied to sale 5 item 1 through PDV_VD_IT_EST_RPS and takes its
        ' value 80 and client 8. A990 counts all 6 lines.
        Dim Linhas = Escreve(Periodo, Fim, Sub(Sped)
                                 FiliL_Rep_Agrup = 53
                                 ' The CNPJ is passed with punctuation, and A010 shows it with
                                 ' digits only.
                                 Notas_Bloco_A("53", CDate(Periodo), CDate(Fim), "53.333.333/0001-53", 1)
                                 RegSped.A990 = New Registros.RegA990
                                 Sped.GerarArquivoTexto_Bloco_A(RegSped)
                             End Sub)
        Assert.Equal({"|A010|53333333000153|",
                      "|A100|1|0|C5|00|1||600||18032024|18032024|200,00|0|0,00|200,00|3,30|200,00|15,20|0,00|0,00|10,00|",
                      "|A170|1|53|CONSERTO|200,00|0,00|||01|200,00|1,6500|3,30|01|200,00|7,6000|15,20|||",
                      "|A100|1|0|C8|00|A||700||20032024|20032024|80,00|0|0,00|80,00|1,32|80,00|6,08|0,00|0,00|0,00|",
                      "|A170|1|53|CONSERTO|80,00|0,00|||01|80,00|1,6500|1,32|01|80,00|7,6000|6,08|||",
                      "|A990|6|"}, Linhas)
    End Sub

    ' One call writes the whole file; each branch's invoices stay under its own C010.
    <Fact>
    Public Sub TodosBlocos_notas_de_cada_filial_sob_seu_C010()
        Dim Linhas = Escreve(Periodo, Fim, Sub(Sped)
                                 RegSped.C001 = New Registros.RegC001 With {.IND_MOV = 0}
                                 ' Each branch's C010 is added before its invoices are read, which
                                 ' is what lets the writer place them under it.
                                 For Each Filial In {51, 52}
                                     FiliL_Rep_Agrup = Filial
                                     RegSped.C010.Add(New Registros.RegC010 With {.CNPJ = Filial & "111111000100", .IND_ESCRI = 2, .COD_FILIAL = Filial})
                                     Notas_Bloco_C_100(CStr(Filial), CDate(Periodo), CDate(Fim), 1)
                                 Next
                                 RegSped.C990 = New Registros.RegC990
                                 ' The fourth argument is 2 here against 1 in the single-block
                                 ' tests. C990 still counts the 8 C lines.
                                 Sped.GerarArquivoTexto_Todos_Blocos(RegSped, "", 0, 2, 0, 0, 0, 0)
                             End Sub)
        ' The projection reduces C100 to NUM_DOC (split index 8) and C170 to the item code (index
        ' 3). Thus the assertion checks only which document sits under which C010: 200 with item
        ' 52 under 51, and 201 with item 51 under 52.
        Assert.Equal({"|C001|0|", "|C010|51111111000100|2|", "|C100|200|", "|C170|52|", "|C010|52111111000100|2|", "|C100|201|", "|C170|51|", "|C990|8|"},
                     Linhas.Select(Function(l) If(l.StartsWith("|C100|"), "|C100|" & l.Split("|"c)(8) & "|", If(l.StartsWith("|C170|"), "|C170|" & l.Split("|"c)(3) & "|", l))).ToArray)
    End Sub

    ' A caller's one block C call with two C010: C180 and C609 carry no branch and come out once,
    ' under the first C010, each with its 9900 row.
    <Fact>
    Public Sub BlocoC_registros_sem_filial_uma_vez_com_9900()
        Dim Linhas = Escreve(Periodo, Fim, Sub(Sped)
                                 RegSped.C001 = New Registros.RegC001 With {.IND_MOV = 0}
                                 For Each Filial In {51, 52}
                                     RegSped.C010.Add(New Registros.RegC010 With {.CNPJ = Filial & "111111000100", .IND_ESCRI = 2, .COD_FILIAL = Filial})
                                 Next
                                 ' C180 and C609 are set on RegSped as a whole, not per C010, so
                                 ' the writer has no branch to place them by.
                                 RegSped.C180.Add(New Registros.RegC180 With {.COD_MOD = "65", .DT_DOC_INI = "01032024", .DT_DOC_FIN = "31032024", .COD_ITEM = "1", .COD_NCM = "", .EX_IPI = ""})
                                 RegSped.C609 = New Registros.RegC609 With {.NUM_PROC = "1", .IND_PROC = "9"}
                                 RegSped.C990 = New Registros.RegC990
                                 Sped.GerarArquivoTexto_Bloco_C(RegSped, "", 0, 2)
                                 ' Finalizadoras runs between block C and block 9, and block 9
                                 ' then writes the 9900 rows that ConfereContagens checks.
                                 Finalizadoras()
                                 Sped.GerarArquivoTexto_Bloco_9(RegSped, , 1, 0)
                             End Sub)
        ' Filtering on the second character keeps only block C lines; 9900 rows start with |9 and
        ' drop out. C990 counts these 6 lines.
        Assert.Equal({"|C001|0|", "|C010|51111111000100|2|", "|C180|65|01032024|31032024|1|||0|", "|C609|1|9|", "|C010|52111111000100|2|", "|C990|6|"},
                     Linhas.Where(Function(l) l(1) = "C"c))
        ConfereContagens(Linhas)
    End Sub
End Class
