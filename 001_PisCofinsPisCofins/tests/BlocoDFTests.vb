''' <summary>Blocks D and F: the data functions as CMD_GERAR_Click calls them, written by the block writers.</summary>
<Collection("Form")>
Public Class BlocoDFTests
    ''' <summary>
    ''' March bounds shared by every D and F test. The April and skipped-movement rows seeded below
    ''' must stay outside them.
    ''' </summary>
    Private Const Periodo As String = "01/03/2024"
    Private Const Fim As String = "31/03/2024"
    ''' <summary>
    ''' The 44-character key is written verbatim into the D100 line, so it must match the expected
    ''' text character for character.
    ''' </summary>
    Private Const Chave As String = "35240361111111000161570010000001231000001234"

    ''' <summary>
    ''' Only the form is opened here; each test seeds its own rows after LimpaBanco.
    ''' </summary>
    Shared Sub New()
        AbreForm()
    End Sub

    ' Branch 61: a freight CT-e (model 57, TP_MOV 29) and a telecom bill (model 22, TP_MOV 63) in March,
    ' a freight entry of April, and a March freight entry whose movement is flagged to skip SPED.
    Private Shared Sub DadosD()
        ' The database is cleared before seeding, so a test may add rows after calling DadosD, as
        ' the per-branch test does for branch 64.
        LimpaBanco()
        ' Worked figures: the CT-e item gives PIS 500 × 1.65% = 8.25 and COFINS 38. The telecom
        ' items 120 and 80 give base 200, PIS 1.98 + 1.32 = 3.30, COFINS 9.12 + 6.08 = 15.20 and
        ' ICMS 30 + 20 = 50. Invoice 789 is dated April and 790 uses movement 63 with
        ' FLAG_NAO_GERAR_ARQ_SPED 1, so neither may appear.
        Exec("INSERT INTO GLB_MOV_OP (CD_MOV_OP, TP_MOV, FLAG_NAO_GERAR_ARQ_SPED) VALUES (61,29,0);" &
             "INSERT INTO GLB_MOV_OP (CD_MOV_OP, TP_MOV, FLAG_NAO_GERAR_ARQ_SPED) VALUES (62,63,0);" &
             "INSERT INTO GLB_MOV_OP (CD_MOV_OP, TP_MOV, FLAG_NAO_GERAR_ARQ_SPED) VALUES (63,29,1);" &
             "INSERT INTO EST_NF_ENT (CD_EMP, CD_FILIAL, CD_NF, NF_NF, SERIE, MODELO, CD_NT_MOV, CD_FORN, DT_EMI, DT_ENT, CHV_NFE, TP_FRETE, VLR_TOT_NF, VLR_DESC) VALUES (1,61,1,123,'1','57',61,9,'2024-03-04','2024-03-05','" & Chave & "',1,500,0);" &
             "INSERT INTO EST_NF_ENT (CD_EMP, CD_FILIAL, CD_NF, NF_NF, SERIE, MODELO, CD_NT_MOV, CD_FORN, DT_EMI, DT_ENT, VLR_TOT_NF, VLR_DESC) VALUES (1,61,2,456,'U','22',62,8,'2024-03-09','2024-03-10',210,10);" &
             "INSERT INTO EST_NF_ENT (CD_EMP, CD_FILIAL, CD_NF, NF_NF, SERIE, MODELO, CD_NT_MOV, CD_FORN, DT_EMI, DT_ENT, TP_FRETE, VLR_TOT_NF, VLR_DESC) VALUES (1,61,3,789,'1','57',61,9,'2024-04-01','2024-04-02',1,900,0);" &
             "INSERT INTO EST_NF_ENT (CD_EMP, CD_FILIAL, CD_NF, NF_NF, SERIE, MODELO, CD_NT_MOV, CD_FORN, DT_EMI, DT_ENT, TP_FRETE, VLR_TOT_NF, VLR_DESC) VALUES (1,61,4,790,'1','57',63,9,'2024-03-20','2024-03-20',1,700,0);" &
             "INSERT INTO EST_NF_ENT_IT (CD_EMP, CD_FILIAL, CD_NF, CD_IT, VLR_TOT_IT, NAT_BC_CRED, IND_NAT_FRT, CST_PIS, VLR_BASE_PIS, ALIQ_PIS, VLR_PIS, CST_COFINS, VLR_BASE_COFINS, ALIQ_COFINS, VLR_COFINS, VLR_BASE_ICMS, VLR_ICMS) VALUES (1,61,1,1,500,'14',2,'50',500,1.65,8.25,'50',500,7.6,38,500,60);" &
             "INSERT INTO EST_NF_ENT_IT (CD_EMP, CD_FILIAL, CD_NF, CD_IT, VLR_TOT_IT, NAT_BC_CRED, CST_PIS, VLR_BASE_PIS, ALIQ_PIS, VLR_PIS, CST_COFINS, VLR_BASE_COFINS, ALIQ_COFINS, VLR_COFINS, VLR_BASE_ICMS, VLR_ICMS) VALUES (1,61,2,1,120,'13','50',120,1.65,1.98,'50',120,7.6,9.12,120,30);" &
             "INSERT INTO EST_NF_ENT_IT (CD_EMP, CD_FILIAL, CD_NF, CD_IT, VLR_TOT_IT, NAT_BC_CRED, CST_PIS, VLR_BASE_PIS, ALIQ_PIS, VLR_PIS, CST_COFINS, VLR_BASE_COFINS, ALIQ_COFINS, VLR_COFINS, VLR_BASE_ICMS, VLR_ICMS) VALUES (1,61,2,2,80,'13','50',80,1.65,1.32,'50',80,7.6,6.08,80,20);" &
             "INSERT INTO EST_NF_ENT_IT (CD_EMP, CD_FILIAL, CD_NF, CD_IT, VLR_TOT_IT, CST_PIS, VLR_BASE_PIS, VLR_PIS) VALUES (1,61,3,1,900,'50',900,14.85);" &
             "INSERT INTO EST_NF_ENT_IT (CD_EMP, CD_FILIAL, CD_NF, CD_IT, VLR_TOT_IT, CST_PIS, VLR_BASE_PIS, VLR_PIS) VALUES (1,61,4,1,700,'50',700,11.55)")
    End Sub

    <Fact>
    Public Sub BlocoD_frete_e_telecom_do_periodo()
        DadosD()
        ' The same three-call pattern as block C: opening record, branch records, then D990 alone.
        ' D990 reports all 11 lines.
        Dim Linhas = Escreve(Periodo, Fim, Sub(Sped)
                                 RegSped.D001 = New Registros.RegD001 With {.IND_MOV = 0}
                                 Sped.GerarArquivoTexto_Bloco_D(RegSped, "", 0, 1)
                                 RegSped = New Escrituracao_PisCofins_Digital()
                                 RegSped.D010.Add(New Registros.RegD010 With {.CNPJ = "61111111000161", .COD_FILIAL = 61})
                                 FiliL_Rep_Agrup = 61
                                 ' Notas_Bloco_D_100 must pick up only the CT-e and
                                 ' Notas_Bloco_D_500 only the telecom bill. D500 gets one D501 and
                                 ' one D505 per item.
                                 Notas_Bloco_D_100("61", CDate(Periodo), CDate(Fim))
                                 Notas_Bloco_D_500("61", CDate(Periodo), CDate(Fim))
                                 Sped.GerarArquivoTexto_Bloco_D(RegSped, "", 0, 1)
                                 RegSped = New Escrituracao_PisCofins_Digital() With {.D990 = New Registros.RegD990}
                                 Sped.GerarArquivoTexto_Bloco_D(RegSped, "", 0, 1)
                             End Sub)
        ' D101 and D105 take IND_NAT_FRT 2 and NAT_BC_CRED 14 from the CT-e item. The two D501
        ' lines keep the items' own values rather than a sum.
        Assert.Equal({"|D001|0|",
                      "|D010|61111111000161|",
                      "|D100|0|1|F9|57|00|1||123|" & Chave & "|04032024|05032024|||500,00|0,00|1|500,00|500,00|60,00|0,00|||",
                      "|D101|2|500,00|50|14|500,00|1,6500|8,25||",
                      "|D105|2|500,00|50|14|500,00|7,6000|38,00||",
                      "|D500|0|1|F8|22|00|U||456|09032024|10032024|210,00|10,00|210,00|0,00|0,00|0,00|200,00|50,00||3,30|15,20||",
                      "|D501|50|120,00|13|120,00|1,6500|1,98||",
                      "|D501|50|80,00|13|80,00|1,6500|1,32||",
                      "|D505|50|120,00|13|120,00|7,6000|9,12||",
                      "|D505|50|80,00|13|80,00|7,6000|6,08||",
                      "|D990|11|"}, Linhas)
    End Sub

    ' A caller's one call with two D010 (branch 64 has a CT-e too): each D100 and D500 comes out once,
    ' under its own D010, through block D's writer and through GerarArquivoTexto_Todos_Blocos, whose
    ' D500 has the layout's 22 fields and whose C509 gives the process and its indicator.
    <Fact>
    Public Sub BlocoD_documentos_de_cada_filial_sob_seu_D010()
        DadosD()
        ' Branch 64 gets a CT-e of its own but no telecom bill, so only branch 61 has a D500.
        Exec("INSERT INTO EST_NF_ENT (CD_EMP, CD_FILIAL, CD_NF, NF_NF, SERIE, MODELO, CD_NT_MOV, CD_FORN, DT_EMI, DT_ENT, TP_FRETE, VLR_TOT_NF, VLR_DESC) VALUES (1,64,5,900,'1','57',61,9,'2024-03-04','2024-03-05',1,50,0);" &
             "INSERT INTO EST_NF_ENT_IT (CD_EMP, CD_FILIAL, CD_NF, CD_IT, VLR_TOT_IT, CST_PIS, VLR_BASE_PIS, VLR_PIS) VALUES (1,64,5,1,50,'50',50,0.83)")
        ' Documentos seeds both branches the same way and takes the final write as a parameter.
        ' This lets the identical records be written once by block D's writer and once by
        ' GerarArquivoTexto_Todos_Blocos.
        Dim Documentos = Function(Gera As Action(Of SpedPisCofins)) Escreve(Periodo, Fim, Sub(Sped)
                                                                                          RegSped.D001 = New Registros.RegD001 With {.IND_MOV = "0"}
                                                                                          For Each Filial In {61, 64}
                                                                                              FiliL_Rep_Agrup = Filial
                                                                                              RegSped.D010.Add(New Registros.RegD010 With {.CNPJ = Filial & "111111000161", .COD_FILIAL = Filial})
                                                                                              Notas_Bloco_D_100(CStr(Filial), CDate(Periodo), CDate(Fim))
                                                                                              Notas_Bloco_D_500(CStr(Filial), CDate(Periodo), CDate(Fim))
                                                                                          Next
                                                                                          RegSped.D990 = New Registros.RegD990
                                                                                          Gera(Sped)
                                                                                      End Sub)
        ' Resumo keeps D010 lines whole and shortens D100 and D500 to the record code plus split
        ' index 9, the document number. For example, the CT-e line becomes |D100|123|.
        Dim Resumo = Function(Linhas As String()) Linhas.Where(Function(l) l.StartsWith("|D010|") OrElse l.StartsWith("|D100|") OrElse l.StartsWith("|D500|")) _
                                                        .Select(Function(l) If(l.StartsWith("|D010|"), l, l.Substring(0, 6) & l.Split("|"c)(9) & "|")).ToArray()
        Dim Esperado = {"|D010|61111111000161|", "|D100|123|", "|D500|456|", "|D010|64111111000161|", "|D100|900|"}
        ' Block D's writer here gets 2 as its fourth argument, where the single-branch test passes
        ' 1.
        Assert.Equal(Esperado, Resumo(Documentos(Sub(Sped) Sped.GerarArquivoTexto_Bloco_D(RegSped, "", 0, 2))))
        Dim Todos = Documentos(Sub(Sped)
                                   RegSped.C010.Add(New Registros.RegC010 With {.CNPJ = "61111111000161", .IND_ESCRI = 2, .COD_FILIAL = 61})
                                   RegSped.C509 = New Registros.RegC509 With {.NUM_PROC = "123", .IND_PROC = "9"}
                                   Sped.GerarArquivoTexto_Todos_Blocos(RegSped, "", 0, 1, 0, 0, 0, 0)
                               End Sub)
        Assert.Equal(Esperado, Resumo(Todos))
        ' This exact line ends right after 15,20|, one empty field shorter than the block D
        ' writer's D500. Assert.Contains would fail if the full-file writer added that field.
        Assert.Contains("|D500|0|1|F8|22|00|U||456|09032024|10032024|210,00|10,00|210,00|0,00|0,00|0,00|200,00|50,00||3,30|15,20|", Todos)
        ' C509 must appear with both its process number and its indicator.
        Assert.Contains("|C509|123|9|", Todos)
    End Sub

    ' Block F's single records F111 and F600, with no F990 in the same call: both lines are written,
    ' each with its 9900 row.
    <Fact>
    Public Sub BlocoF_registros_unicos_escritos_e_contados()
        Dim Linhas = Escreve(Periodo, Fim, Sub(Sped)
                                 RegSped.F001 = New Registros.RegF001 With {.IND_MOV = 0}
                                 Sped.GerarArquivoTexto_Bloco_F(RegSped, "", 0, 1)
                                 ' A fresh RegSped keeps F001 from being written twice.
                                 RegSped = New Escrituracao_PisCofins_Digital()
                                 RegSped.F010.Add(New Registros.RegF010 With {.CNPJ = "62222222000162", .COD_FILIAL = 62})
                                 RegSped.F111 = New Registros.RegF111 With {.NUM_PROC = "123", .IND_PROC = "9"}
                                 ' VL_RET 4,65 is VL_RET_PIS 0,65 plus VL_RET_COFINS 3,00. All
                                 ' values are given as ready-formatted text.
                                 RegSped.F600 = New Registros.RegF600 With {.IND_NAT_RET = "01", .DT_RET = "15032024", .VL_BC_RET = "100,00", .VL_RET = "4,65", .COD_REC = "5952",
                                     .IND_NAT_REC = "0", .CNPJ = "62222222000162", .VL_RET_PIS = "0,65", .VL_RET_COFINS = "3,00", .IND_DEC = "0"}
                                 Sped.GerarArquivoTexto_Bloco_F(RegSped, "", 0, 1)
                                 RegSped = New Escrituracao_PisCofins_Digital() With {.F990 = New Registros.RegF990}
                                 Sped.GerarArquivoTexto_Bloco_F(RegSped, "", 0, 1)
                                 ' Finalizadoras must run before block 9 so the 9900 rows cover
                                 ' F111 and F600.
                                 Finalizadoras()
                                 Sped.GerarArquivoTexto_Bloco_9(RegSped, , 1, 0)
                             End Sub)
        ' F990 counts the 5 block F lines across the three calls.
        Assert.Equal({"|F001|0|", "|F010|62222222000162|", "|F111|123|9|", "|F600|01|15032024|100,00|4,65|5952|0|62222222000162|0,65|3,00|0|", "|F990|5|"},
                     Linhas.Where(Function(l) l(1) = "F"c))
        ConfereContagens(Linhas)
    End Sub

    ' Branches 62 and 63 share a CNPJ root and are grouped, so each F010 is read with both codes, as
    ' the form does; each F010 still gets only its own rows, once, and rows of April are left out.
    <Fact>
    Public Sub BlocoF_operacoes_e_depreciacao_do_periodo_por_filial()
        Const F100 As String = "INSERT INTO CTB_EFD_F100 (CD_EMP, CD_FILIAL, DT_OPER, IND_OPER, COD_PART, COD_ITEM, VL_OPER, CST_PIS, VL_BC_PIS, ALIQ_PIS, VL_PIS, CST_COFINS, VL_BC_COFINS, ALIQ_COFINS, VL_COFINS, NAT_BC_CRED, IND_ORIG_CRED, COD_CTA, DESC_DOC_OPER) VALUES "
        Const F120 As String = "INSERT INTO CTB_EFD_F120 (CD_EMP, CD_FILIAL, DT_OPER, NAT_BC_CRED, IDENT_BEM_IMOB, IND_ORIG_CRED, IND_UTIL_BEM_IMOB, VL_OPER_DEP, PARC_OPER_NAO_BC_CRED, CST_PIS, VL_BC_PIS, ALIQ_PIS, VL_PIS, CST_COFINS, VL_BC_COFINS, ALIQ_COFINS, VL_COFINS, COD_CTA, DESC_BEM_IMOB) VALUES "
        LimpaBanco()
        ' The April F100 of branch 62 and the April F120 of branch 63 lie outside the period and
        ' must be dropped. That leaves one F100 and one F120 for 62 and one F100 for 63.
        Exec(F100 & "(1,62,'2024-03-15','0','P1','IT1',1000,'50',1000,1.65,16.5,'50',1000,7.6,76,'13','0','1.1.1','ALUGUEL');" &
             F100 & "(1,62,'2024-04-01','0','P1','IT1',999,'50',999,1.65,16.48,'50',999,7.6,75.92,'13','0','1.1.1','ALUGUEL ABRIL');" &
             F100 & "(1,63,'2024-03-20','1','P2','IT2',400,'01',400,1.65,6.6,'01',400,7.6,30.4,NULL,NULL,'3.1.1','RECEITA');" &
             F120 & "(1,62,'2024-03-31','09','01','0','1',3000,0,'50',3000,1.65,49.5,'50',3000,7.6,228,'1.2.3','MAQUINA');" &
             F120 & "(1,63,'2024-04-30','09','01','0','1',3000,0,'50',3000,1.65,49.5,'50',3000,7.6,228,'1.2.3','MAQUINA ABRIL')")
        Dim Linhas = Escreve(Periodo, Fim, Sub(Sped)
                                 RegSped.F001 = New Registros.RegF001 With {.IND_MOV = 0}
                                 Sped.GerarArquivoTexto_Bloco_F(RegSped, "", 0, 2)
                                 RegSped = New Escrituracao_PisCofins_Digital()
                                 ' Both data functions get the grouped list "62,63" on every pass,
                                 ' so each reads both branches twice. The expected output shows
                                 ' each row only once, under the F010 of its own CD_FILIAL.
                                 For Each Filial In {62, 63}
                                     ' Concatenation gives 6222222200062 and 6222222200063, 13
                                     ' characters each, which is what the expected F010 lines
                                     ' contain.
                                     RegSped.F010.Add(New Registros.RegF010 With {.CNPJ = "62222222000" & Filial, .COD_FILIAL = Filial})
                                     Notas_Bloco_F_100("62,63", CDate(Periodo), CDate(Fim))
                                     Notas_Bloco_F_120("62,63", CDate(Periodo), CDate(Fim))
                                 Next
                                 RegSped.F990 = New Registros.RegF990
                                 Sped.GerarArquivoTexto_Bloco_F(RegSped, "", 0, 2)
                             End Sub)
        ' F990 counts the 7 lines; branch 63 has no F120 because its only depreciation row is in
        ' April.
        Assert.Equal({"|F001|0|",
                      "|F010|6222222200062|",
                      "|F100|0|P1|IT1|15032024|1000,00|50|1000,00|1,6500|16,50|50|1000,00|7,6000|76,00|13|0|1.1.1||ALUGUEL|",
                      "|F120|09|01|0|1|3000,00|0,00|50|3000,00|1,6500|49,50|50|3000,00|7,6000|228,00|1.2.3||MAQUINA|",
                      "|F010|6222222200063|",
                      "|F100|1|P2|IT2|20032024|400,00|01|400,00|1,6500|6,60|01|400,00|7,6000|30,40|||3.1.1||RECEITA|",
                      "|F990|7|"}, Linhas)
    End Sub

    ' One call with two F010, each with its F100, and single records of blocks 0 and 1
    ' (1102 was never written): each comes out once, with a 9900 row for each record type.
    <Fact>
    Public Sub TodosBlocos_F100_sob_seu_F010_e_registros_unicos_contados()
        Dim Linhas = Escreve(Periodo, Fim, Sub(Sped)
                                 ' Single records of blocks 0 and 1 are set alongside block F so
                                 ' the full writer handles more than one block of single records
                                 ' in one call.
                                 RegSped.R0206 = New Registros.Reg0206 With {.COD_COMB = "910101001"}
                                 RegSped.R0450 = New Registros.Reg0450 With {.COD_INF = "1", .TXT = "OBS"}
                                 RegSped.R0990 = New Registros.Reg0990
                                 RegSped.F001 = New Registros.RegF001 With {.IND_MOV = "0"}
                                 For Each Filial In {"62", "63"}
                                     RegSped.F010.Add(New Registros.RegF010 With {.CNPJ = "62222222000" & Filial, .COD_FILIAL = Filial})
                                     ' F100 rows are added directly with COD_FILIAL set. VL_OPER
                                     ' takes the branch code, so each output line shows which
                                     ' branch it came from: 62,00 or 63,00.
                                     RegSped.F100.Add(New Registros.RegF100 With {.IND_OPER = "0", .COD_PART = "P" & Filial, .COD_ITEM = "", .DT_OPER = "15032024", .VL_OPER = Filial & ",00",
                                         .CST_PIS = "50", .VL_BC_PIS = "1,00", .ALIQ_PIS = "1,6500", .VL_PIS = "0,02", .CST_COFINS = "50", .VL_BC_COFINS = "1,00", .ALIQ_COFINS = "7,6000",
                                         .VL_COFINS = "0,08", .NAT_BC_CRED = "13", .IND_ORIG_CRED = "0", .COD_CTA = "", .COD_CCUS = "", .DESC_DOC_OPER = "ALUGUEL", .COD_FILIAL = Filial})
                                 Next
                                 RegSped.F990 = New Registros.RegF990
                                 RegSped.R1020 = New Registros.Reg1020 With {.NUM_PROC = "123", .IND_NAT_ACAO = "01", .DT_DEC_ADM = "01012024"}
                                 ' R1102 is the record the comment calls never written; the
                                 ' assertion after the call requires its line in the output.
                                 RegSped.R1102 = New Registros.Reg1102 With {.VL_CRED_PIS_TRIB_MI = "1,00", .VL_CRED_PIS_NT_MI = "0,00", .VL_CRED_PIS_EXP = "0,00"}
                                 RegSped.R1990 = New Registros.Reg1990
                                 Finalizadoras()
                                 ' The third argument is 1 here, where every other full-file call
                                 ' passes 0.
                                 Sped.GerarArquivoTexto_Todos_Blocos(RegSped, "", 1, 2, 0, 0, 0, 0)
                             End Sub)
        Assert.Equal({"|F001|0|", "|F010|6222222200062|", "|F100|0|P62||15032024|62,00|50|1,00|1,6500|0,02|50|1,00|7,6000|0,08|13|0|||ALUGUEL|",
                      "|F010|6222222200063|", "|F100|0|P63||15032024|63,00|50|1,00|1,6500|0,02|50|1,00|7,6000|0,08|13|0|||ALUGUEL|", "|F990|6|"},
                     Linhas.Where(Function(l) l(1) = "F"c))
        Assert.Contains("|1102|1,00|0,00|0,00|", Linhas)
        ' ConfereContagens compares the 9900 rows with the lines actually written, so R0206,
        ' R0450, F111-style single records and 1102 each need their count row.
        ConfereContagens(Linhas)
    End Sub
End Class
