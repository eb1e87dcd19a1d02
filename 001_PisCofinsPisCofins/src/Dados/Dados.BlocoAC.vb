Imports PisCofins.PisCofins.Registros

''' <summary>
''' Data functions of blocks A and C: each reads one kind of document of the period for the branch
''' list that the form passes ("1,2", pasted into IN) and adds its records to RegSped. Values are
''' written as the file wants them: amounts with two decimals and a comma, rates with four, dates
''' ddMMyyyy. Documents are keyed (CodNf, COD_ID) so that FilterC and cRefC100 find their children,
''' and C100 carries the C010's branch (FiliL_Rep_Agrup) in COD_FILIAL.
''' </summary>
Partial Module Dados
    ''' <summary>
    ''' The same parenthesised list follows IN for C500 and NOT IN for C100 and C190 entries, so
    ''' each entry invoice goes to only one of them.
    ''' </summary>
    Private Const ModelosC500AC As String = "('06','28','29')"

    ''' <summary>
    ''' Block A: one A100 per service document and one A170 per item. Cgc is written in A010, and
    ''' Regime 0 adds the services taken.
    ''' </summary>
    Public Sub Notas_Bloco_A(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date, ByVal Cgc As String, ByVal Regime As Integer)
        ' The shared item columns keep the three UNION ALL parts aligned. Eleven header columns
        ' precede them, so I.CD_IT is column 12, the last key in the final ORDER BY.
        Dim Itens As String = ", I.CD_IT, I.CD_PROD, P.DS_PROD, I.VLR_TOT_IT, I.VLR_DESC_IT, I.CST_PIS, I.VLR_BASE_PIS, I.ALIQ_PIS, I.VLR_PIS," &
            " I.CST_COFINS, I.VLR_BASE_COFINS, I.ALIQ_COFINS, I.VLR_COFINS"
        ' Services issued (TP_MOV 32), services taken by non-cumulative branches, and RPS of the tills.
        Dim Sql As String = "SELECT 1 ORIGEM, N.CD_FILIAL, N.CD_NF CHAVE, N.CD_CLI COD_PART, S.SERIE, N.NF_NF NUM_DOC, N.DT_EMI_NF DT_DOC," &
            " N.DT_EMI_NF DT_EXE, N.TP_PGTO, N.VLR_ISS, '' NAT_BC_CRED" & Itens &
            " FROM EST_NF_SAI N INNER JOIN EST_NF_SAI_IT I ON I.CD_EMP = N.CD_EMP AND I.CD_FILIAL = N.CD_FILIAL AND I.CD_NF = N.CD_NF" &
            " INNER JOIN GLB_MOV_OP M ON M.CD_MOV_OP = N.CD_NT_MOV" &
            " LEFT JOIN EST_NF_SERIE S ON S.CD_EMP = N.CD_EMP AND S.CD_NF_SERIE = N.CD_NF_SERIE" &
            " LEFT JOIN EST_PRODUTO P ON P.CD_PROD = I.CD_PROD" &
            " WHERE N.CD_EMP = 1 AND N.CD_FILIAL IN (" & CodFil & ") AND N.DT_EMI_NF BETWEEN @DtIni AND @DtFim" &
            " AND N.STS_NF = 0 AND M.TP_MOV = 32 AND M.FLAG_NAO_GERAR_ARQ_SPED = 0"
        ' The union takes its column names from the first part, so for entries N.DT_EMI lands in
        ' DT_DOC and N.DT_ENT in DT_EXE. Entries have no status filter.
        If Regime = 0 Then
            Sql &= " UNION ALL SELECT 2, N.CD_FILIAL, N.CD_NF, N.CD_FORN, N.SERIE, N.NF_NF, N.DT_EMI, N.DT_ENT, N.TP_PGTO, N.VLR_ISS, I.NAT_BC_CRED" & Itens &
                " FROM EST_NF_ENT N INNER JOIN EST_NF_ENT_IT I ON I.CD_EMP = N.CD_EMP AND I.CD_FILIAL = N.CD_FILIAL AND I.CD_NF = N.CD_NF" &
                " INNER JOIN GLB_MOV_OP M ON M.CD_MOV_OP = N.CD_NT_MOV" &
                " LEFT JOIN EST_PRODUTO P ON P.CD_PROD = I.CD_PROD" &
                " WHERE N.CD_EMP = 1 AND N.CD_FILIAL IN (" & CodFil & ") AND N.DT_ENT BETWEEN @DtIni AND @DtFim" &
                " AND M.TP_MOV = 32 AND M.FLAG_NAO_GERAR_ARQ_SPED = 0"
        End If
        ' For RPS, CHAVE is the RPS ID and the period is tested on DT_COMP. Only items with ST_IT
        ' = 1 of sales with ST_VD = 0 are read; TP_PGTO and VLR_ISS are forced to 0. The ORDER BY
        ' appended here sorts the whole union.
        Sql &= " UNION ALL SELECT 3, R.CD_FILIAL, R.ID, R.CD_CLI, R.SERIE, R.NR_RPS, R.DT_COMP, R.DT_COMP, 0, 0, ''" & Itens &
            " FROM PDV_VD_IT_EST_RPS X INNER JOIN PDV_VD_IT I ON I.CD_EMP = X.CD_EMP AND I.CD_FILIAL = X.CD_FILIAL AND I.CD_VD = X.CD_VD AND I.CD_IT = X.CD_IT" &
            " INNER JOIN PDV_VD V ON V.CD_EMP = I.CD_EMP AND V.CD_FILIAL = I.CD_FILIAL AND V.CD_VD = I.CD_VD" &
            " INNER JOIN EST_RPS R ON R.CD_EMP = X.CD_EMP AND R.CD_FILIAL = X.CD_FILIAL AND R.ID = X.ID" &
            " LEFT JOIN EST_PRODUTO P ON P.CD_PROD = I.CD_PROD" &
            " WHERE V.CD_EMP = 1 AND V.CD_FILIAL IN (" & CodFil & ") AND R.DT_COMP BETWEEN @DtIni AND @DtFim AND I.ST_IT = 1 AND V.ST_VD = 0" &
            " ORDER BY 1, 2, 3, 12"
        ' LinhasAC binds only the period. The regime is applied in VB code, by appending or
        ' omitting the entries part.
        Dim Linhas = LinhasAC(Sql, DtIni, DtFim)
        ' Without rows no A010 is set, so a branch with no services writes nothing in block A.
        If Linhas.Count = 0 Then Exit Sub
        RegSped.A010 = New RegA010 With {.CNPJ = RetiraCaracteresEspeciais(Cgc)}
        ' Example key: "2-4-1830". Origin is part of it because exits, entries and RPS come from
        ' different tables and can share a number. The key is also CodNf on A100 and its A170s.
        For Each Doc In Linhas.GroupBy(Function(r) r("ORIGEM").ToString & "-" & r("CD_FILIAL").ToString & "-" & r("CHAVE").ToString)
            Dim Cab As DataRow = Doc.First
            ' Only origin 2 counts as an entry; RPS (3) are treated as issued, like exits.
            Dim Entrada As Boolean = CInt(Cab("ORIGEM")) = 2
            ' Example: items 300 and 200 with discounts of 20 give VL_DOC 480.00. VL_ISS is read
            ' once from the first row because the header value repeats on every item row. Withheld
            ' PIS and COFINS are always zero.
            Dim A100 As New RegA100 With {.CodNf = Doc.Key, .COD_FILIAL = CStr(FiliL_Rep_Agrup), .IND_OPER = If(Entrada, "0", "1"),
                .IND_EMIT = If(Entrada, "1", "0"), .COD_PART = PartAC(Entrada, Cab("COD_PART")), .COD_SIT = "00", .SER = TextoCampo(Cab("SERIE")),
                .SUBSER = "", .NUM_DOC = TextoCampo(Cab("NUM_DOC")), .CHV_NFSE = "", .DT_DOC = DataSped(Cab("DT_DOC")),
                .DT_EXE_SERV = DataSped(Cab("DT_EXE")), .VL_DOC = ValorSped(SomaAC(Doc, "VLR_TOT_IT") - SomaAC(Doc, "VLR_DESC_IT")),
                .IND_PGTO = TextoCampo(Cab("TP_PGTO")), .VL_DESC = ValorSped(SomaAC(Doc, "VLR_DESC_IT")),
                .VL_BC_PIS = ValorSped(SomaAC(Doc, "VLR_BASE_PIS")), .VL_PIS = ValorSped(SomaAC(Doc, "VLR_PIS")),
                .VL_BC_COFINS = ValorSped(SomaAC(Doc, "VLR_BASE_COFINS")), .VL_COFINS = ValorSped(SomaAC(Doc, "VLR_COFINS")),
                .VL_PIS_RET = ValorSped(0), .VL_COFINS_RET = ValorSped(0), .VL_ISS = ValorSped(NumeroCampo(Cab("VLR_ISS")))}
            For Each r In Doc
                ' IND_ORIG_CRED is "0" only for entries. Rates get four decimals, and COD_CTA is
                ' CodCta as it stands at this call.
                A100.A170.Add(New RegA170 With {.CodNf = Doc.Key, .NUM_ITEM = TextoCampo(r("CD_IT")), .COD_ITEM = TextoCampo(r("CD_PROD")),
                    .DESCR_COMPL = TextoCampo(r("DS_PROD")), .VL_ITEM = ValorSped(NumeroCampo(r("VLR_TOT_IT"))), .VL_DESC = ValorSped(NumeroCampo(r("VLR_DESC_IT"))),
                    .NAT_BC_CRED = TextoCampo(r("NAT_BC_CRED")), .IND_ORIG_CRED = If(Entrada, "0", ""), .CST_PIS = TextoCampo(r("CST_PIS")),
                    .VL_BC_PIS = ValorSped(NumeroCampo(r("VLR_BASE_PIS"))), .ALIQ_PIS = ValorSped(NumeroCampo(r("ALIQ_PIS")), 4), .VL_PIS = ValorSped(NumeroCampo(r("VLR_PIS"))),
                    .CST_COFINS = TextoCampo(r("CST_COFINS")), .VL_BC_COFINS = ValorSped(NumeroCampo(r("VLR_BASE_COFINS"))),
                    .ALIQ_COFINS = ValorSped(NumeroCampo(r("ALIQ_COFINS")), 4), .VL_COFINS = ValorSped(NumeroCampo(r("VLR_COFINS"))), .COD_CTA = CodCta, .COD_CCUS = ""})
            Next
            RegSped.A100.Add(A100)
        Next
    End Sub

    ''' <summary>Mode 0: entry invoices (the form calls it for non-cumulative branches); mode 1: exit invoices.</summary>
    Public Sub Notas_Bloco_C_100(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date, ByVal Modo As Integer)
        ' Any Modo other than 0 reads exits, which get no model filter. For entries, a null model
        ' counts as 55 both in the filter and in COD_MOD.
        If Modo = 0 Then
            NotasC100AC(LinhasAC(SqlNotasAC(CodFil, True, "ISNULL(N.MODELO,'55') NOT IN " & ModelosC500AC), DtIni, DtFim))
        Else
            NotasC100AC(LinhasAC(SqlNotasAC(CodFil, False), DtIni, DtFim))
        End If
    End Sub

    ''' <summary>
    ''' Sales of the NFC-e tills (model 65, C100 with C175 by CFOP and CST) and, when "Inclui vendas Sat"
    ''' is ticked without "Retira vendas Sat", the sales of the SAT tills (model 59, C100 with C170).
    ''' </summary>
    Public Sub Notas_Bloco_C_100_NFC_e(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date, ByVal RetiraSat As Integer, ByVal IncluiSat As Integer)
        ' The parenthesis opened here is closed when Tills is passed on, so the optional OR stays
        ' grouped after the AND. Example: IncluiSat 1 with RetiraSat 0 gives
        ' "(ISNULL(C.FLAG_NFCE,0) = 1 OR ISNULL(C.FLAG_SAT,0) = 1)".
        Dim Tills As String = "(ISNULL(C.FLAG_NFCE,0) = 1"
        If IncluiSat = 1 And RetiraSat = 0 Then Tills &= " OR ISNULL(C.FLAG_SAT,0) = 1"
        ' SqlVendasAC tests the NFC-e flag first, so a till flagged as both gets model 65 and its
        ' C100 gets C175.
        NotasC100AC(LinhasAC(SqlVendasAC(CodFil, Tills & ")"), DtIni, DtFim))
    End Sub

    ''' <summary>Exit invoices consolidated by model and item: C180 with C181 (PIS) and C185 (COFINS).</summary>
    Public Sub Notas_Bloco_C_180(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date)
        ' Example group key: "55|123", for model 55 and product 123. The key is also stored as
        ' COD_VALID.
        For Each Prod In LinhasAC(SqlNotasAC(CodFil, False), DtIni, DtFim).GroupBy(Function(r) TextoCampo(r("COD_MOD")) & "|" & TextoCampo(r("CD_PROD")))
            Dim Cab As DataRow = Prod.First
            Dim C180 As New RegC180 With {.COD_MOD = TextoCampo(Cab("COD_MOD")), .DT_DOC_INI = DtIni.ToString("ddMMyyyy"), .DT_DOC_FIN = DtFim.ToString("ddMMyyyy"),
                .COD_ITEM = TextoCampo(Cab("CD_PROD")), .COD_NCM = TextoCampo(Cab("NCM")), .EX_IPI = "", .VL_TOT_ITEM = SomaAC(Prod, "VLR_TOT_IT"), .COD_VALID = Prod.Key}
            ' One C181 per CST, CFOP and rate within the product. Example: the same product under
            ' CFOP 5102 and 6102 gives two C181 records.
            For Each Grp In Prod.GroupBy(Function(r) TextoCampo(r("CST_PIS")) & "|" & TextoCampo(r("CFOP")) & "|" & TextoCampo(r("ALIQ_PIS")))
                C180.C181.Add(New RegC181 With {.CST_PIS = TextoCampo(Grp.First()("CST_PIS")), .CFOP = TextoCampo(Grp.First()("CFOP")), .VL_ITEM = SomaAC(Grp, "VLR_TOT_IT"),
                    .VL_DESC = ValorSped(SomaAC(Grp, "VLR_DESC_IT")), .VL_BC_PIS = ValorSped(SomaAC(Grp, "VLR_BASE_PIS")), .ALIQ_PIS = ValorSped(NumeroCampo(Grp.First()("ALIQ_PIS")), 4),
                    .QUANT_BC_PIS = "", .ALIQ_PIS_QUANT = "", .VL_PIS = ValorSped(SomaAC(Grp, "VLR_PIS")), .COD_CTA = CodCta})
            Next
            ' C185 is grouped on its own keys, so a product can have a different number of C185
            ' than C181 records.
            For Each Grp In Prod.GroupBy(Function(r) TextoCampo(r("CST_COFINS")) & "|" & TextoCampo(r("CFOP")) & "|" & TextoCampo(r("ALIQ_COFINS")))
                C180.C185.Add(New RegC185 With {.CST_COFINS = TextoCampo(Grp.First()("CST_COFINS")), .CFOP = TextoCampo(Grp.First()("CFOP")), .VL_ITEM = SomaAC(Grp, "VLR_TOT_IT"),
                    .VL_DESC = ValorSped(SomaAC(Grp, "VLR_DESC_IT")), .VL_BC_COFINS = ValorSped(SomaAC(Grp, "VLR_BASE_COFINS")), .ALIQ_COFINS = ValorSped(NumeroCampo(Grp.First()("ALIQ_COFINS")), 4),
                    .QUANT_BC_COFINS = "", .ALIQ_COFINS_QUANT = "", .VL_COFINS = ValorSped(SomaAC(Grp, "VLR_COFINS")), .COD_CTA = CodCta})
            Next
            RegSped.C180.Add(C180)
        Next
    End Sub

    ''' <summary>Entry invoices consolidated by model and item: C190 with C191/C195 by supplier CNPJ, CST and CFOP.</summary>
    Public Sub Notas_Bloco_C_190(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date)
        ' Uses the same filter as C100 mode 0, so the bills that go to C500 never appear here.
        Dim Linhas = LinhasAC(SqlNotasAC(CodFil, True, "ISNULL(N.MODELO,'55') NOT IN " & ModelosC500AC), DtIni, DtFim)
        For Each Prod In Linhas.GroupBy(Function(r) TextoCampo(r("COD_MOD")) & "|" & TextoCampo(r("CD_PROD")))
            Dim Cab As DataRow = Prod.First
            Dim C190 As New RegC190 With {.COD_MOD = TextoCampo(Cab("COD_MOD")), .DT_REF_INI = DtIni.ToString("ddMMyyyy"), .DT_REF_FIN = DtFim.ToString("ddMMyyyy"),
                .COD_ITEM = TextoCampo(Cab("CD_PROD")), .COD_NCM = TextoCampo(Cab("NCM")), .EX_IPI = "", .VL_TOT_ITEM = ValorSped(SomaAC(Prod, "VLR_TOT_IT"))}
            ' The supplier CNPJ is part of the key, so the same product from two suppliers gives
            ' two C191 records. A supplier missing from the LEFT JOIN gives an empty CNPJ, and
            ' such rows group together.
            For Each Grp In Prod.GroupBy(Function(r) TextoCampo(r("CGC")) & "|" & TextoCampo(r("CST_PIS")) & "|" & TextoCampo(r("CFOP")) & "|" & TextoCampo(r("ALIQ_PIS")))
                C190.C191.Add(New RegC191 With {.CNPJ_CPF_PART = RetiraCaracteresEspeciais(TextoCampo(Grp.First()("CGC"))), .CST_PIS = TextoCampo(Grp.First()("CST_PIS")),
                    .CFOP = TextoCampo(Grp.First()("CFOP")), .VL_ITEM = ValorSped(SomaAC(Grp, "VLR_TOT_IT")), .VL_DESC = ValorSped(SomaAC(Grp, "VLR_DESC_IT")),
                    .VL_BC_PIS = ValorSped(SomaAC(Grp, "VLR_BASE_PIS")), .ALIQ_PIS = ValorSped(NumeroCampo(Grp.First()("ALIQ_PIS")), 4), .QUANT_BC_PIS = "",
                    .ALIQ_PIS_QUANT = "", .VL_PIS = ValorSped(SomaAC(Grp, "VLR_PIS")), .COD_CTA = CodCta})
            Next
            For Each Grp In Prod.GroupBy(Function(r) TextoCampo(r("CGC")) & "|" & TextoCampo(r("CST_COFINS")) & "|" & TextoCampo(r("CFOP")) & "|" & TextoCampo(r("ALIQ_COFINS")))
                C190.C195.Add(New RegC195 With {.CNPJ_CPF_PART = RetiraCaracteresEspeciais(TextoCampo(Grp.First()("CGC"))), .CST_COFINS = TextoCampo(Grp.First()("CST_COFINS")),
                    .CFOP = TextoCampo(Grp.First()("CFOP")), .VL_ITEM = ValorSped(SomaAC(Grp, "VLR_TOT_IT")), .VL_DESC = ValorSped(SomaAC(Grp, "VLR_DESC_IT")),
                    .VL_BC_COFINS = ValorSped(SomaAC(Grp, "VLR_BASE_COFINS")), .ALIQ_COFINS = ValorSped(NumeroCampo(Grp.First()("ALIQ_COFINS")), 4), .QUANT_BC_COFINS = "",
                    .ALIQ_COFINS_QUANT = "", .VL_COFINS = ValorSped(SomaAC(Grp, "VLR_COFINS")), .COD_CTA = CodCta})
            Next
            RegSped.C190.Add(C190)
        Next
    End Sub

    ''' <summary>
    ''' ECF tills (neither NFC-e, SAT nor import): C400 per till, C405 per summary map of the period,
    ''' C481/C485 per CST, rate and item of that day's sales. COD_ID (branch-till) ties them together.
    ''' </summary>
    Public Sub RegistrosECF_C400(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date)
        ' Each row is one summary map of one till and day. TillsEcfAC keeps only tills flagged
        ' neither as NFC-e, SAT nor import.
        Dim Sql As String = "SELECT C.CD_FILIAL, C.CD_CX, C.ECF_MOD, C.ECF_FAB, R.DT_ECF, R.CRO, R.CRZ, R.NUM_COO_FIN, R.GT_FIN, R.VL_BRT" &
            " FROM PDV_CX C INNER JOIN PDV_MAPA_RESUMO R ON R.CD_EMP = C.CD_EMP AND R.CD_FILIAL = C.CD_FILIAL AND R.CD_CX = C.CD_CX" &
            " WHERE C.CD_EMP = 1 AND C.CD_FILIAL IN (" & CodFil & ") AND R.DT_ECF BETWEEN @DtIni AND @DtFim AND " & TillsEcfAC &
            " ORDER BY C.CD_FILIAL, C.CD_CX, R.DT_ECF"
        ' Sales are read once for all tills and filtered in memory for each map, instead of one
        ' query per day.
        Dim Vendas = LinhasAC(SqlVendasAC(CodFil, TillsEcfAC), DtIni, DtFim)
        ' Example key: "4-2", for branch 4 and till 2. The same key is COD_ID on C400, C405, C481
        ' and C485.
        For Each Cx In LinhasAC(Sql, DtIni, DtFim).GroupBy(Function(r) r("CD_FILIAL").ToString & "-" & r("CD_CX").ToString)
            Dim C400 As New RegC400 With {.COD_MOD = "2D", .ECF_MOD = TextoCampo(Cx.First()("ECF_MOD")), .ECF_FAB = TextoCampo(Cx.First()("ECF_FAB")),
                .ECF_CX = TextoCampo(Cx.First()("CD_CX")), .COD_ID = Cx.Key}
            For Each Mapa In Cx
                Dim Dia As String = DataSped(Mapa("DT_ECF"))
                Dim C405 As New RegC405 With {.DT_DOC = Dia, .CRO = TextoCampo(Mapa("CRO")), .CRZ = TextoCampo(Mapa("CRZ")), .NUM_COO_FIN = TextoCampo(Mapa("NUM_COO_FIN")),
                    .GT_FIN = ValorSped(NumeroCampo(Mapa("GT_FIN"))), .VL_BRT = ValorSped(NumeroCampo(Mapa("VL_BRT"))), .COD_ID = Cx.Key}
                ' Sales pair with a map by branch-till and by the DataSped text of both dates. A
                ' day without sales gives a C405 with no C481 or C485.
                Dim DoDia = Vendas.Where(Function(r) r("CD_FILIAL").ToString & "-" & r("CD_CX").ToString = Cx.Key AndAlso DataSped(r("DT_DOC")) = Dia).ToList
                ' VL_ITEM is net of discount, since C481 has no discount field.
                For Each Grp In DoDia.GroupBy(Function(r) TextoCampo(r("CST_PIS")) & "|" & TextoCampo(r("ALIQ_PIS")) & "|" & TextoCampo(r("CD_PROD")))
                    C405.C481.Add(New RegC481 With {.DT_DOC = Dia, .CST_PIS = TextoCampo(Grp.First()("CST_PIS")), .VL_ITEM = ValorSped(LiquidoAC(Grp)),
                        .VL_BC_PIS = ValorSped(SomaAC(Grp, "VLR_BASE_PIS")), .ALIQ_PIS = ValorSped(NumeroCampo(Grp.First()("ALIQ_PIS")), 4), .QUANT_BC_PIS = "",
                        .ALIQ_PIS_QUANT = "", .VL_PIS = ValorSped(SomaAC(Grp, "VLR_PIS")), .COD_ITEM = TextoCampo(Grp.First()("CD_PROD")), .COD_CTA = CodCta, .COD_ID = Cx.Key})
                Next
                For Each Grp In DoDia.GroupBy(Function(r) TextoCampo(r("CST_COFINS")) & "|" & TextoCampo(r("ALIQ_COFINS")) & "|" & TextoCampo(r("CD_PROD")))
                    C405.C485.Add(New RegC485 With {.DT_DOC = Dia, .CST_COFINS = TextoCampo(Grp.First()("CST_COFINS")), .VL_ITEM = ValorSped(LiquidoAC(Grp)),
                        .VL_BC_COFINS = ValorSped(SomaAC(Grp, "VLR_BASE_COFINS")), .ALIQ_COFINS = ValorSped(NumeroCampo(Grp.First()("ALIQ_COFINS")), 4), .QUANT_BC_COFINS = "",
                        .ALIQ_COFINS_QUANT = "", .VL_COFINS = ValorSped(SomaAC(Grp, "VLR_COFINS")), .COD_ITEM = TextoCampo(Grp.First()("CD_PROD")), .COD_CTA = CodCta, .COD_ID = Cx.Key})
                Next
                ' Maps arrive ordered by date, so each till's C405 records follow the calendar.
                C400.C405.Add(C405)
            Next
            RegSped.C400.Add(C400)
        Next
    End Sub

    ''' <summary>ECF sales of the period consolidated: C490 with C491/C495 by item, CST, CFOP and rate; counts kept for block 9.</summary>
    Public Sub RegistrosECF_C490(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date)
        ' Reads the same ECF sales as C400, this time for the whole period at once.
        Dim Vendas = LinhasAC(SqlVendasAC(CodFil, TillsEcfAC), DtIni, DtFim)
        If Vendas.Count = 0 Then Exit Sub
        ' One C490 is set per call. C491 and C495 go straight onto RegSped rather than under C490.
        RegSped.C490 = New RegC490 With {.DT_DOC_INI = DtIni.ToString("ddMMyyyy"), .DT_DOC_FIN = DtFim.ToString("ddMMyyyy"), .COD_MOD = "2D"}
        For Each Grp In Vendas.GroupBy(Function(r) TextoCampo(r("CD_PROD")) & "|" & TextoCampo(r("CST_PIS")) & "|" & TextoCampo(r("CFOP")) & "|" & TextoCampo(r("ALIQ_PIS")))
            RegSped.C491.Add(New RegC491 With {.COD_ITEM = TextoCampo(Grp.First()("CD_PROD")), .CST_PIS = TextoCampo(Grp.First()("CST_PIS")), .CFOP = TextoCampo(Grp.First()("CFOP")),
                .VL_ITEM = ValorSped(LiquidoAC(Grp)), .VL_BC_PIS = ValorSped(SomaAC(Grp, "VLR_BASE_PIS")), .ALIQ_PIS = ValorSped(NumeroCampo(Grp.First()("ALIQ_PIS")), 4),
                .QUANT_BC_PIS = "", .ALIQ_PIS_QUANT = "", .VL_PIS = ValorSped(SomaAC(Grp, "VLR_PIS")), .COD_CTA = CodCta})
            ' contadorC491 and ContadorC495 only grow here; neither is reset in this module.
            contadorC491 += 1
        Next
        For Each Grp In Vendas.GroupBy(Function(r) TextoCampo(r("CD_PROD")) & "|" & TextoCampo(r("CST_COFINS")) & "|" & TextoCampo(r("CFOP")) & "|" & TextoCampo(r("ALIQ_COFINS")))
            RegSped.C495.Add(New RegC495 With {.COD_ITEM = TextoCampo(Grp.First()("CD_PROD")), .CST_COFINS = TextoCampo(Grp.First()("CST_COFINS")), .CFOP = TextoCampo(Grp.First()("CFOP")),
                .VL_ITEM = ValorSped(LiquidoAC(Grp)), .VL_BC_COFINS = ValorSped(SomaAC(Grp, "VLR_BASE_COFINS")), .ALIQ_COFINS = ValorSped(NumeroCampo(Grp.First()("ALIQ_COFINS")), 4),
                .QUANT_BC_COFINS = "", .ALIQ_COFINS_QUANT = "", .VL_COFINS = ValorSped(SomaAC(Grp, "VLR_COFINS")), .COD_CTA = CodCta})
            ContadorC495 += 1
        Next
    End Sub

    ''' <summary>Energy, gas and water bills among the entries (models 06, 28, 29): C500 with C501/C505 by CST, rate and credit nature.</summary>
    Public Sub Notas_Bloco_C_500(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date)
        ' Entries only, so the key needs no origin: "4-1830". MODELO is tested without ISNULL, so
        ' an invoice with a null model never reaches C500; C100 counts it as 55.
        For Each Doc In LinhasAC(SqlNotasAC(CodFil, True, "N.MODELO IN " & ModelosC500AC), DtIni, DtFim).GroupBy(Function(r) r("CD_FILIAL").ToString & "-" & r("CD_NF").ToString)
            Dim Cab As DataRow = Doc.First
            ' VL_DOC is the header total as stored, while ICMS, PIS and COFINS are summed over the
            ' items. CHV_DOCe takes the invoice key.
            Dim C500 As New RegC500 With {.COD_PART = PartAC(True, Cab("COD_PART")), .COD_MOD = TextoCampo(Cab("COD_MOD")), .COD_SIT = "00", .SER = TextoCampo(Cab("SERIE")),
                .SUBSER = "", .NUM_DOC = TextoCampo(Cab("NUM_DOC")), .DT_DOC = DataSped(Cab("DT_DOC")), .DT_ENT = DataSped(Cab("DT_ES")),
                .VL_DOC = ValorSped(NumeroCampo(Cab("VLR_TOT_NF"))), .VL_ICMS = ValorSped(SomaAC(Doc, "VLR_ICMS")), .COD_INF = "",
                .VL_PIS = ValorSped(SomaAC(Doc, "VLR_PIS")), .VL_COFINS = ValorSped(SomaAC(Doc, "VLR_COFINS")), .CHV_DOCe = TextoCampo(Cab("CHV"))}
            ' Credit nature is in the key, so items differing only in NAT_BC_CRED give separate
            ' C501 records.
            For Each Grp In Doc.GroupBy(Function(r) TextoCampo(r("CST_PIS")) & "|" & TextoCampo(r("ALIQ_PIS")) & "|" & TextoCampo(r("NAT_BC_CRED")))
                C500.C501.Add(New RegC501 With {.CST_PIS = TextoCampo(Grp.First()("CST_PIS")), .VL_ITEM = ValorSped(SomaAC(Grp, "VLR_TOT_IT")),
                    .NAT_BC_CRED = TextoCampo(Grp.First()("NAT_BC_CRED")), .VL_BC_PIS = ValorSped(SomaAC(Grp, "VLR_BASE_PIS")),
                    .ALIQ_PIS = ValorSped(NumeroCampo(Grp.First()("ALIQ_PIS")), 4), .VL_PIS = ValorSped(SomaAC(Grp, "VLR_PIS")), .COD_CTA = CodCta})
            Next
            For Each Grp In Doc.GroupBy(Function(r) TextoCampo(r("CST_COFINS")) & "|" & TextoCampo(r("ALIQ_COFINS")) & "|" & TextoCampo(r("NAT_BC_CRED")))
                C500.C505.Add(New RegC505 With {.CST_COFINS = TextoCampo(Grp.First()("CST_COFINS")), .VL_ITEM = ValorSped(SomaAC(Grp, "VLR_TOT_IT")),
                    .NAT_BC_CRED = TextoCampo(Grp.First()("NAT_BC_CRED")), .VL_BC_COFINS = ValorSped(SomaAC(Grp, "VLR_BASE_COFINS")),
                    .ALIQ_COFINS = ValorSped(NumeroCampo(Grp.First()("ALIQ_COFINS")), 4), .VL_COFINS = ValorSped(SomaAC(Grp, "VLR_COFINS")), .COD_CTA = CodCta})
            Next
            RegSped.C500.Add(C500)
        Next
    End Sub

    ''' <summary>SAT sales summarised per device and day (C860, CF-e numbers first to last) with C870 per item, CFOP, CST and rate.</summary>
    Public Sub Notas_Bloco_C_860(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date)
        ' One C860 per branch, till and day. Example key: "4-3-" followed by the DataSped day.
        For Each Dia In LinhasAC(SqlVendasAC(CodFil, "ISNULL(C.FLAG_SAT,0) = 1"), DtIni, DtFim).GroupBy(Function(r) r("CD_FILIAL").ToString & "-" & r("CD_CX").ToString & "-" & DataSped(r("DT_DOC")))
            ' Numbers are compared as Long, not as text. Example: CF-e 1005, 998 and 1001 give
            ' DOC_INI 998 and DOC_FIM 1005.
            Dim C860 As New RegC860 With {.COD_MOD = "59", .NR_SAT = TextoCampo(Dia.First()("NR_SAT")), .DT_DOC = DataSped(Dia.First()("DT_DOC")),
                .DOC_INI = Dia.Min(Function(r) CLng(NumeroCampo(r("NUM_DOC")))).ToString, .DOC_FIM = Dia.Max(Function(r) CLng(NumeroCampo(r("NUM_DOC")))).ToString, .COD_ID = Dia.Key}
            ' C870 carries PIS and COFINS together, so both CSTs and rates are part of the key.
            For Each Grp In Dia.GroupBy(Function(r) TextoCampo(r("CD_PROD")) & "|" & TextoCampo(r("CFOP")) & "|" & TextoCampo(r("CST_PIS")) & "|" & TextoCampo(r("ALIQ_PIS")) & "|" & TextoCampo(r("CST_COFINS")) & "|" & TextoCampo(r("ALIQ_COFINS")))
                Dim r0 As DataRow = Grp.First
                C860.C870.Add(New RegC870 With {.COD_ITEM = TextoCampo(r0("CD_PROD")), .CFOP = TextoCampo(r0("CFOP")), .VL_ITEM = ValorSped(SomaAC(Grp, "VLR_TOT_IT")),
                    .VL_DESC = ValorSped(SomaAC(Grp, "VLR_DESC_IT")), .CST_PIS = TextoCampo(r0("CST_PIS")), .VL_BC_PIS = ValorSped(SomaAC(Grp, "VLR_BASE_PIS")),
                    .ALIQ_PIS = ValorSped(NumeroCampo(r0("ALIQ_PIS")), 4), .VL_PIS = ValorSped(SomaAC(Grp, "VLR_PIS")), .CST_COFINS = TextoCampo(r0("CST_COFINS")),
                    .VL_BC_COFINS = ValorSped(SomaAC(Grp, "VLR_BASE_COFINS")), .ALIQ_COFINS = ValorSped(NumeroCampo(r0("ALIQ_COFINS")), 4),
                    .VL_COFINS = ValorSped(SomaAC(Grp, "VLR_COFINS")), .COD_CTA = CodCta})
            Next
            RegSped.C860.Add(C860)
        Next
    End Sub

    ''' <summary>
    ''' Null flags count as 0, so a till with no flag set is an ECF till. The string has no OR, so
    ''' it can follow AND without parentheses.
    ''' </summary>
    Private Const TillsEcfAC As String = "ISNULL(C.FLAG_NFCE,0) = 0 AND ISNULL(C.FLAG_SAT,0) = 0 AND ISNULL(C.CX_IMPORTACAO,0) = 0"

    ''' <summary>Prod rows of the valid invoices of the period that are neither services (block A) nor transport (block D).</summary>
    Private Function SqlNotasAC(ByVal CodFil As String, ByVal Entrada As Boolean, Optional ByVal Filtro As String = "") As String
        Dim Sql As String
        If Entrada Then
            ' For entries, the model comes from the invoice (null gives '55'), CGC is the
            ' supplier's, and DT_ES is the entry date. Both branches name their columns alike, so
            ' callers read either kind of row the same way.
            Sql = "SELECT 'E' ORIGEM, N.CD_FILIAL, N.CD_NF, N.CD_FORN COD_PART, ISNULL(N.MODELO,'55') COD_MOD, N.SERIE, N.DT_EMI DT_DOC, N.DT_ENT DT_ES, F.CGC, I.NAT_BC_CRED, '' CPF_CNPJ,"
        Else
            ' For exits, model and series come from EST_NF_SERIE, and DT_ES falls back to the
            ' issue date when DT_SAI is null.
            Sql = "SELECT 'S' ORIGEM, N.CD_FILIAL, N.CD_NF, N.CD_CLI COD_PART, ISNULL(S.MODELO,'55') COD_MOD, S.SERIE, N.DT_EMI_NF DT_DOC, ISNULL(N.DT_SAI,N.DT_EMI_NF) DT_ES, '' CGC, '' NAT_BC_CRED, '' CPF_CNPJ,"
        End If
        Sql &= " N.NF_NF NUM_DOC, N.CHV_NFE CHV, N.TP_PGTO, N.VLR_TOT_NF, N.VLR_DESC, N.VLR_FRETE, N.VLR_SEGURO, N.VLR_OUTRAS, I.CD_IT, I.CD_PROD,"
        Sql &= " P.DS_PROD, P.UNID, P.NCM, I.QTD, I.VLR_TOT_IT, I.VLR_DESC_IT, I.CST_ICMS, O.CFOP, I.CD_NT_OP, I.VLR_BASE_ICMS, I.ALIQ_ICMS, I.VLR_ICMS,"
        Sql &= " I.VLR_IPI, I.CST_PIS, I.VLR_BASE_PIS, I.ALIQ_PIS, I.VLR_PIS, I.CST_COFINS, I.VLR_BASE_COFINS, I.ALIQ_COFINS, I.VLR_COFINS"
        If Entrada Then
            Sql &= " FROM EST_NF_ENT N INNER JOIN EST_NF_ENT_IT I ON I.CD_EMP = N.CD_EMP AND I.CD_FILIAL = N.CD_FILIAL AND I.CD_NF = N.CD_NF"
            Sql &= " LEFT JOIN EST_FORNECEDOR F ON F.CD_FORN = N.CD_FORN"
        Else
            Sql &= " FROM EST_NF_SAI N INNER JOIN EST_NF_SAI_IT I ON I.CD_EMP = N.CD_EMP AND I.CD_FILIAL = N.CD_FILIAL AND I.CD_NF = N.CD_NF"
            Sql &= " LEFT JOIN EST_NF_SERIE S ON S.CD_EMP = N.CD_EMP AND S.CD_NF_SERIE = N.CD_NF_SERIE"
        End If
        ' The INNER JOIN drops invoices whose operation is not found, as well as the ones the flag
        ' in the WHERE excludes.
        Sql &= " INNER JOIN GLB_MOV_OP M ON M.CD_MOV_OP = N.CD_NT_MOV"
        ' CFOP comes through the item's nature, so an item with no matching nature has a null
        ' CFOP.
        Sql &= " LEFT JOIN GLB_NT_OP O ON O.CD_NT_OP = I.CD_NT_OP"
        Sql &= " LEFT JOIN EST_PRODUTO P ON P.CD_PROD = I.CD_PROD"
        Sql &= " WHERE N.CD_EMP = 1 AND N.CD_FILIAL IN (" & CodFil & ")"
        ' Entries are taken by entry date with no status test; exits by issue date, and only when
        ' STS_NF = 0.
        Sql &= If(Entrada, " AND N.DT_ENT BETWEEN @DtIni AND @DtFim", " AND N.DT_EMI_NF BETWEEN @DtIni AND @DtFim AND N.STS_NF = 0")
        ' TP_MOV 32 goes to block A. FLAG_NAO_GERAR_ARQ_SPED = 0 keeps out the operations marked
        ' not to be written.
        Sql &= " AND M.TP_MOV NOT IN (29,32,47,63) AND M.FLAG_NAO_GERAR_ARQ_SPED = 0"
        ' Filtro is appended with AND; an empty Filtro adds nothing.
        If Filtro <> "" Then Sql &= " AND " & Filtro
        Return Sql & " ORDER BY N.CD_FILIAL, N.CD_NF, I.CD_IT"
    End Function

    ''' <summary>Valid sale items of the period on the tills that Tills selects, with the same columns as SqlNotasAC.</summary>
    Private Function SqlVendasAC(ByVal CodFil As String, ByVal Tills As String) As String
        ' VLR_TOT_NF and VLR_DESC are NULL so that NotasC100AC sums the items instead. ORIGEM is
        ' 'V', CD_VD stands in as CD_NF, and CD_CX and NR_SAT are extra columns for C400 and C860.
        ' Freight, insurance, ICMS and IPI are 0.
        Return "SELECT 'V' ORIGEM, V.CD_FILIAL, V.CD_VD CD_NF, V.CD_CX, V.CD_CLI COD_PART, V.CPF_CNPJ, C.NR_SAT," &
            " CASE WHEN ISNULL(C.FLAG_NFCE,0) = 1 THEN '65' WHEN ISNULL(C.FLAG_SAT,0) = 1 THEN '59' ELSE '2D' END COD_MOD," &
            " V.SERIE, V.DT_VD DT_DOC, V.DT_VD DT_ES, '' CGC, '' NAT_BC_CRED, V.NR_DOC NUM_DOC, V.CHV_DOC CHV, 0 TP_PGTO, NULL VLR_TOT_NF," &
            " NULL VLR_DESC, 0 VLR_FRETE, 0 VLR_SEGURO, 0 VLR_OUTRAS, V.CD_IT, V.CD_PROD, P.DS_PROD, P.UNID, P.NCM, V.QTD, V.VLR_TOT_IT," &
            " V.VLR_DESC_IT, '' CST_ICMS, V.CFOP, '' CD_NT_OP, 0 VLR_BASE_ICMS, 0 ALIQ_ICMS, 0 VLR_ICMS, 0 VLR_IPI, V.CST_PIS, V.VLR_BASE_PIS," &
            " V.ALIQ_PIS, V.VLR_PIS, V.CST_COFINS, V.VLR_BASE_COFINS, V.ALIQ_COFINS, V.VLR_COFINS" &
            " FROM V_PDV_VD_IT V INNER JOIN PDV_CX C ON C.CD_EMP = V.CD_EMP AND C.CD_FILIAL = V.CD_FILIAL AND C.CD_CX = V.CD_CX" &
            " LEFT JOIN EST_PRODUTO P ON P.CD_PROD = V.CD_PROD" &
            " WHERE V.CD_EMP = 1 AND V.CD_FILIAL IN (" & CodFil & ") AND V.DT_VD BETWEEN @DtIni AND @DtFim AND " & Tills &
            " ORDER BY V.CD_FILIAL, V.CD_CX, V.DT_VD, V.CD_VD, V.CD_IT"
    End Function

    ''' <summary>
    ''' C100 per document of the rows (SqlNotasAC or SqlVendasAC), under the current C010's branch, with its
    ''' items as C170, or for NFC-e (model 65) as C175 by CFOP, CST and rate. Header totals the ERP keeps
    ''' (VLR_TOT_NF, VLR_DESC) are written as stored; the others are the sums of the items.
    ''' </summary>
    Private Sub NotasC100AC(ByVal Linhas As List(Of DataRow))
        ' Origin, branch and number make the key, as "E4-1830", "S4-1830" or "V4-77", so documents
        ' of different tables with the same number stay apart. It is also CodNf on the C100 and
        ' its C170 or C175 records.
        For Each Doc In Linhas.GroupBy(Function(r) TextoCampo(r("ORIGEM")) & r("CD_FILIAL").ToString & "-" & r("CD_NF").ToString)
            Dim Cab As DataRow = Doc.First
            ' Only 'E' is an entry; 'S' exits and 'V' sales are issued by the branch.
            Dim Entrada As Boolean = TextoCampo(Cab("ORIGEM")) = "E"
            Dim Key As String = Doc.Key
            ' COD_FILIAL is the FiliL_Rep_Agrup value of the last BuscaFiliaisAgrupadas call, and
            ' it is the same for every document of the call.
            Dim C100 As New RegC100 With {.CodNf = Key, .COD_FILIAL = CStr(FiliL_Rep_Agrup), .COD_PART = PartAC(Entrada, Cab("COD_PART")),
                .COD_MOD = TextoCampo(Cab("COD_MOD")), .COD_SIT = "00", .SER = TextoCampo(Cab("SERIE")), .NUM_DOC = TextoCampo(Cab("NUM_DOC")), .CHV_NFE = TextoCampo(Cab("CHV")),
                .DT_DOC = DataSped(Cab("DT_DOC")), .DT_E_S = DataSped(Cab("DT_ES")), .IND_PGTO = TextoCampo(Cab("TP_PGTO")), .VL_ABAT_NT = ValorSped(0),
                .VL_MERC = ValorSped(SomaAC(Doc, "VLR_TOT_IT")), .VL_FRT = ValorSped(NumeroCampo(Cab("VLR_FRETE"))), .VL_SEG = ValorSped(NumeroCampo(Cab("VLR_SEGURO"))),
                .VL_OUT_DA = ValorSped(NumeroCampo(Cab("VLR_OUTRAS"))), .VL_BC_ICMS = ValorSped(SomaAC(Doc, "VLR_BASE_ICMS")), .VL_ICMS = ValorSped(SomaAC(Doc, "VLR_ICMS")),
                .VL_BC_ICMS_ST = ValorSped(0), .VL_ICMS_ST = ValorSped(0), .VL_IPI = ValorSped(SomaAC(Doc, "VLR_IPI")), .VL_PIS = ValorSped(SomaAC(Doc, "VLR_PIS")),
                .VL_COFINS = ValorSped(SomaAC(Doc, "VLR_COFINS")), .VL_PIS_ST = ValorSped(0), .VL_COFINS_ST = ValorSped(0)}
            ' Freight 0 gives IND_FRT "9", and any other value gives "0"; sales always carry 0, so
            ' they get "9".
            C100.IND_FRT = If(NumeroCampo(Cab("VLR_FRETE")) = 0, "9", "0")
            ' Invoices use the header discount as stored. Sales have NULL there and use the sum of
            ' item discounts: 1.50 and 0.50 give 2.00.
            C100.VL_DESC = ValorSped(If(IsDBNull(Cab("VLR_DESC")), SomaAC(Doc, "VLR_DESC_IT"), NumeroCampo(Cab("VLR_DESC"))))
            ' Example for a sale: items of 50 and 30 with 2 of discount give VL_DOC 78.00.
            C100.VL_DOC = ValorSped(If(IsDBNull(Cab("VLR_TOT_NF")), SomaAC(Doc, "VLR_TOT_IT") - SomaAC(Doc, "VLR_DESC_IT"), NumeroCampo(Cab("VLR_TOT_NF"))))
            C100.IND_OPER = If(Entrada, "0", "1")
            C100.IND_EMIT = If(Entrada, "1", "0")
            ' Consumer sales: with "Consumidor final" ticked, a client whose CPF/CNPJ is not of a valid
            ' length is written as a final consumer (no participant).
            Dim CpfCnpj As String = RetiraCaracteresEspeciais(TextoCampo(Cab("CPF_CNPJ")))
            ' Only sales are affected. An 11- or 14-digit document keeps the participant; any
            ' other length, empty included, clears COD_PART.
            If TextoCampo(Cab("ORIGEM")) = "V" AndAlso FRM_PISCOFINS.CHK_CONS_FINAL_NFCE.Checked AndAlso Len(CpfCnpj) <> 11 AndAlso Len(CpfCnpj) <> 14 Then C100.COD_PART = ""
            ' Only model 65 is aggregated into C175. Every other model, 59 and 55 included, gets
            ' one C170 per item.
            If C100.COD_MOD = "65" Then
                For Each Grp In Doc.GroupBy(Function(r) TextoCampo(r("CFOP")) & "|" & TextoCampo(r("CST_PIS")) & "|" & TextoCampo(r("ALIQ_PIS")) & "|" & TextoCampo(r("CST_COFINS")) & "|" & TextoCampo(r("ALIQ_COFINS")))
                    Dim r0 As DataRow = Grp.First
                    C100.C175.Add(New RegC175 With {.CodNf = Key, .CFOP = TextoCampo(r0("CFOP")), .VL_OPR = ValorSped(SomaAC(Grp, "VLR_TOT_IT")),
                        .VL_DESC = ValorSped(SomaAC(Grp, "VLR_DESC_IT")), .CST_PIS = TextoCampo(r0("CST_PIS")), .VL_BC_PIS = ValorSped(SomaAC(Grp, "VLR_BASE_PIS")),
                        .ALIQ_PIS = ValorSped(NumeroCampo(r0("ALIQ_PIS")), 4), .QUANT_BC_PIS = "", .ALIQ_PIS_QUANT = "", .VL_PIS = ValorSped(SomaAC(Grp, "VLR_PIS")),
                        .CST_COFINS = TextoCampo(r0("CST_COFINS")), .VL_BC_COFINS = ValorSped(SomaAC(Grp, "VLR_BASE_COFINS")),
                        .ALIQ_COFINS = ValorSped(NumeroCampo(r0("ALIQ_COFINS")), 4), .QUANT_BC_COFINS = "", .ALIQ_COFINS_QUANT = "",
                        .VL_COFINS = ValorSped(SomaAC(Grp, "VLR_COFINS")), .COD_CTA = CodCta, .INFO_COMPL = ""})
                Next
            Else
                For Each r In Doc
                    ' QTD has five decimals, an empty product unit becomes "UN", and ICMS ST and
                    ' IPI base are fixed at zero.
                    C100.C170.Add(New RegC170 With {.CodNf = Key, .NUM_ITEM = TextoCampo(r("CD_IT")), .COD_ITEM = TextoCampo(r("CD_PROD")), .DESCR_COMPL = TextoCampo(r("DS_PROD")),
                        .QTD = ValorSped(NumeroCampo(r("QTD")), 5), .UNID = If(TextoCampo(r("UNID")) = "", "UN", TextoCampo(r("UNID"))), .VL_ITEM = ValorSped(NumeroCampo(r("VLR_TOT_IT"))),
                        .VL_DESC = ValorSped(NumeroCampo(r("VLR_DESC_IT"))), .IND_MOV = "0", .CST_ICMS = TextoCampo(r("CST_ICMS")), .CFOP = TextoCampo(r("CFOP")),
                        .COD_NAT = TextoCampo(r("CD_NT_OP")), .VL_BC_ICMS = ValorSped(NumeroCampo(r("VLR_BASE_ICMS"))), .ALIQ_ICMS = ValorSped(NumeroCampo(r("ALIQ_ICMS"))),
                        .VL_ICMS = ValorSped(NumeroCampo(r("VLR_ICMS"))), .VL_BC_ICMS_ST = ValorSped(0), .ALIQ_ST = ValorSped(0), .VL_ICMS_ST = ValorSped(0), .IND_APUR = "0",
                        .CST_IPI = "", .COD_ENQ = "", .VL_BC_IPI = ValorSped(0), .ALIQ_IPI = ValorSped(0), .VL_IPI = ValorSped(NumeroCampo(r("VLR_IPI"))),
                        .CST_PIS = TextoCampo(r("CST_PIS")), .VL_BC_PIS = ValorSped(NumeroCampo(r("VLR_BASE_PIS"))), .ALIQ_PIS = ValorSped(NumeroCampo(r("ALIQ_PIS")), 4),
                        .QUANT_BC_PIS = "", .ALIQ_PIS_QUANT = "", .VL_PIS = ValorSped(NumeroCampo(r("VLR_PIS"))), .CST_COFINS = TextoCampo(r("CST_COFINS")),
                        .VL_BC_COFINS = ValorSped(NumeroCampo(r("VLR_BASE_COFINS"))), .ALIQ_COFINS = ValorSped(NumeroCampo(r("ALIQ_COFINS")), 4), .QUANT_BC_COFINS = "",
                        .ALIQ_COFINS_QUANT = "", .VL_COFINS = ValorSped(NumeroCampo(r("VLR_COFINS"))), .COD_CTA = CodCta})
                Next
            End If
            RegSped.C100.Add(C100)
        Next
    End Sub

    Private Function LinhasAC(ByVal Sql As String, ByVal DtIni As Date, ByVal DtFim As Date) As List(Of DataRow)
        Dim Rs As New DataSet
        ' When RetornaRegistro reports nothing, an empty list is returned, so callers can group
        ' and count without testing.
        If Not RetornaRegistro(Rs, Sql, ParametrosPeriodo(DtIni, DtFim)) Then Return New List(Of DataRow)
        Return Rs.Tables(0).Rows.Cast(Of DataRow).ToList
    End Function

    ''' <summary>Participant code as block 0 writes it in 0150: "F" and the supplier, "C" and the customer.</summary>
    Private Function PartAC(ByVal Fornecedor As Boolean, ByVal Codigo As Object) As String
        ' An empty code gives an empty participant rather than a bare "C" or "F".
        If TextoCampo(Codigo) = "" Then Return ""
        Return If(Fornecedor, "F", "C") & TextoCampo(Codigo)
    End Function

    Private Function SomaAC(ByVal Linhas As IEnumerable(Of DataRow), ByVal Coluna As String) As Decimal
        ' Each cell goes through NumeroCampo; an empty group sums to 0.
        Return Linhas.Sum(Function(r) NumeroCampo(r(Coluna)))
    End Function

    ''' <summary>Prod value net of discount, for the records that have no discount field.</summary>
    Private Function LiquidoAC(ByVal Linhas As IEnumerable(Of DataRow)) As Decimal
        ' Example: 100 of items with 5 of discount gives 95.
        Return SomaAC(Linhas, "VLR_TOT_IT") - SomaAC(Linhas, "VLR_DESC_IT")
    End Function
End Module
