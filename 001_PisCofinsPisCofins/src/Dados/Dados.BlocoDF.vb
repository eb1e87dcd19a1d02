Partial Module Dados
    ''' <summary>
    ''' D100 with its D101 (PIS) and D105 (COFINS) lines: the transport documents (every model but the
    ''' communication ones, 21 and 22) among the entries of the period whose movement type is one of
    ''' block D's (TP_MOV 29, 47, 63), one D101/D105 pair per item.
    ''' </summary>
    Public Sub Notas_Bloco_D_100(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date)
        Dim Doc As Registros.RegD100 = Nothing, Nota As String = ""
        For Each Row As DataRow In NotasBlocoD(CodFil, DtIni, DtFim, False)
            If Nota <> Row("CD_FILIAL").ToString & "/" & Row("CD_NF").ToString Then
                Nota = Row("CD_FILIAL").ToString & "/" & Row("CD_NF").ToString
                Doc = New Registros.RegD100 With {
                    .IND_OPER = "0", .IND_EMIT = "1", .COD_PART = ParticipanteDF(Row("CD_FORN")), .COD_MOD = TextoCampo(Row("MODELO")),
                    .COD_SIT = "00", .SER = TextoCampo(Row("SERIE")), .SUBSER = "", .NUM_DOC = TextoCampo(Row("NF_NF")),
                    .CHV_CTE = TextoCampo(Row("CHV_NFE")), .DT_DOC = DataSped(Row("DT_EMI")), .DT_A_P = DataSped(Row("DT_ENT")),
                    .TP_CTe = "", .CHV_CTE_REF = "", .VL_DOC = ValorSped(Row("VLR_TOT_NF")), .VL_DESC = ValorSped(Row("VLR_DESC")),
                    .IND_FRT = TextoCampo(Row("TP_FRETE")), .VL_SERV = ValorSped(Row("VLR_TOT_NF")),
                    .VL_BC_ICMS = ValorSped(Row("BASE_ICMS_NF")), .VL_ICMS = ValorSped(Row("ICMS_NF")), .VL_NT = ValorSped(0),
                    .COD_INF = "", .COD_CTA = CodCta, .COD_FILIAL = CStr(FiliL_Rep_Agrup)}
                RegSped.D100.Add(Doc)
            End If
            Doc.D101.Add(New Registros.RegD101 With {
                .IND_NAT_FRT = TextoCampo(Row("IND_NAT_FRT")), .VL_ITEM = ValorSped(Row("VLR_TOT_IT")), .CST_PIS = TextoCampo(Row("CST_PIS")),
                .NAT_BC_CRED = TextoCampo(Row("NAT_BC_CRED")), .VL_BC_PIS = ValorSped(Row("VLR_BASE_PIS")),
                .ALIQ_PIS = ValorSped(Row("ALIQ_PIS"), 4), .VL_PIS = ValorSped(Row("VLR_PIS")), .COD_CTA = CodCta})
            Doc.D105.Add(New Registros.RegD105 With {
                .IND_NAT_FRT = TextoCampo(Row("IND_NAT_FRT")), .VL_ITEM = ValorSped(Row("VLR_TOT_IT")), .CST_COFINS = TextoCampo(Row("CST_COFINS")),
                .NAT_BC_CRED = TextoCampo(Row("NAT_BC_CRED")), .VL_BC_COFINS = ValorSped(Row("VLR_BASE_COFINS")),
                .ALIQ_COFINS = ValorSped(Row("ALIQ_COFINS"), 4), .VL_COFINS = ValorSped(Row("VLR_COFINS")), .COD_CTA = CodCta})
        Next
    End Sub

    ''' <summary>
    ''' D500 with its D501 (PIS) and D505 (COFINS) lines: the communication (model 21) and
    ''' telecommunication (model 22) bills among the same entries, one D501/D505 pair per item.
    ''' </summary>
    Public Sub Notas_Bloco_D_500(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date)
        Dim Doc As Registros.RegD500 = Nothing
        For Each Row As DataRow In NotasBlocoD(CodFil, DtIni, DtFim, True)
            If Doc Is Nothing OrElse Doc.CodNf <> Row("CD_FILIAL").ToString & "/" & Row("CD_NF").ToString Then
                Doc = New Registros.RegD500 With {
                    .CodNf = Row("CD_FILIAL").ToString & "/" & Row("CD_NF").ToString, .IND_OPER = "0", .IND_EMIT = "1", .COD_PART = ParticipanteDF(Row("CD_FORN")),
                    .COD_MOD = TextoCampo(Row("MODELO")), .COD_SIT = "00", .SER = TextoCampo(Row("SERIE")), .SUBSER = "",
                    .NUM_DOC = TextoCampo(Row("NF_NF")), .DT_DOC = DataSped(Row("DT_EMI")), .DT_A_P = DataSped(Row("DT_ENT")),
                    .VL_DOC = ValorSped(Row("VLR_TOT_NF")), .VL_DESC = ValorSped(Row("VLR_DESC")), .VL_SERV = ValorSped(Row("VLR_TOT_NF")),
                    .VL_SERV_NT = ValorSped(0), .VL_TERC = ValorSped(0), .VL_DA = ValorSped(0),
                    .VL_BC_ICMS = ValorSped(Row("BASE_ICMS_NF")), .VL_ICMS = ValorSped(Row("ICMS_NF")), .COD_INF = "",
                    .VL_PIS = ValorSped(Row("PIS_NF")), .VL_COFINS = ValorSped(Row("COFINS_NF")), .CHV_NFE = TextoCampo(Row("CHV_NFE")),
                    .COD_FILIAL = CStr(FiliL_Rep_Agrup)}
                RegSped.D500.Add(Doc)
            End If
            Doc.D501.Add(New Registros.RegD501 With {
                .CST_PIS = TextoCampo(Row("CST_PIS")), .VL_ITEM = ValorSped(Row("VLR_TOT_IT")), .NAT_BC_CRED = TextoCampo(Row("NAT_BC_CRED")),
                .VL_BC_PIS = ValorSped(Row("VLR_BASE_PIS")), .ALIQ_PIS = ValorSped(Row("ALIQ_PIS"), 4),
                .VL_PIS = ValorSped(Row("VLR_PIS")), .COD_CTA = CodCta})
            Doc.D505.Add(New Registros.RegD505 With {
                .CST_COFINS = TextoCampo(Row("CST_COFINS")), .VL_ITEM = ValorSped(Row("VLR_TOT_IT")), .NAT_BC_CRED = TextoCampo(Row("NAT_BC_CRED")),
                .VL_BC_COFINS = ValorSped(Row("VLR_BASE_COFINS")), .ALIQ_COFINS = ValorSped(Row("ALIQ_COFINS"), 4),
                .VL_COFINS = ValorSped(Row("VLR_COFINS")), .COD_CTA = CodCta})
        Next
    End Sub

    ''' <summary>
    ''' F100: the other operations of CTB_EFD_F100 dated in the period, for the branches of CodFil.
    ''' Block F keeps every branch in one RegSped and writes each F010 with its own branch's rows,
    ''' so a branch already read (grouped branches call this once per F010) is not read again.
    ''' </summary>
    Public Sub Notas_Bloco_F_100(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date)
        Dim Lidas As List(Of String) = RegSped.F100.Select(Function(r) r.COD_FILIAL).ToList
        For Each Row As DataRow In LinhasBlocoF("CTB_EFD_F100", CodFil, DtIni, DtFim)
            If Lidas.Contains(Row("CD_FILIAL").ToString) Then Continue For
            RegSped.F100.Add(New Registros.RegF100 With {
                .IND_OPER = TextoCampo(Row("IND_OPER")), .COD_PART = TextoCampo(Row("COD_PART")), .COD_ITEM = TextoCampo(Row("COD_ITEM")),
                .DT_OPER = DataSped(Row("DT_OPER")), .VL_OPER = ValorSped(Row("VL_OPER")),
                .CST_PIS = TextoCampo(Row("CST_PIS")), .VL_BC_PIS = ValorSped(Row("VL_BC_PIS")), .ALIQ_PIS = ValorSped(Row("ALIQ_PIS"), 4),
                .VL_PIS = ValorSped(Row("VL_PIS")), .CST_COFINS = TextoCampo(Row("CST_COFINS")), .VL_BC_COFINS = ValorSped(Row("VL_BC_COFINS")),
                .ALIQ_COFINS = ValorSped(Row("ALIQ_COFINS"), 4), .VL_COFINS = ValorSped(Row("VL_COFINS")),
                .NAT_BC_CRED = TextoCampo(Row("NAT_BC_CRED")), .IND_ORIG_CRED = TextoCampo(Row("IND_ORIG_CRED")),
                .COD_CTA = TextoCampo(Row("COD_CTA")), .COD_CCUS = TextoCampo(Row("COD_CCUS")),
                .DESC_DOC_OPER = TextoCampo(Row("DESC_DOC_OPER")), .COD_FILIAL = Row("CD_FILIAL").ToString})
        Next
    End Sub

    ''' <summary>
    ''' F120: the depreciation credits of CTB_EFD_F120 dated in the period, as F100 does.
    ''' </summary>
    Public Sub Notas_Bloco_F_120(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date)
        Dim Lidas As List(Of String) = RegSped.F120.Select(Function(r) r.COD_FILIAL).ToList
        For Each Row As DataRow In LinhasBlocoF("CTB_EFD_F120", CodFil, DtIni, DtFim)
            If Lidas.Contains(Row("CD_FILIAL").ToString) Then Continue For
            RegSped.F120.Add(New Registros.RegF120 With {
                .NAT_BC_CRED = TextoCampo(Row("NAT_BC_CRED")), .IDENT_BEM_IMOB = TextoCampo(Row("IDENT_BEM_IMOB")),
                .IND_ORIG_CRED = TextoCampo(Row("IND_ORIG_CRED")), .IND_UTIL_BEM_IMOB = TextoCampo(Row("IND_UTIL_BEM_IMOB")),
                .VL_OPER_DEP = ValorSped(Row("VL_OPER_DEP")), .PARC_OPER_NAO_BC_CRED = ValorSped(Row("PARC_OPER_NAO_BC_CRED")),
                .CST_PIS = TextoCampo(Row("CST_PIS")), .VL_BC_PIS = ValorSped(Row("VL_BC_PIS")), .ALIQ_PIS = ValorSped(Row("ALIQ_PIS"), 4),
                .VL_PIS = ValorSped(Row("VL_PIS")), .CST_COFINS = TextoCampo(Row("CST_COFINS")), .VL_BC_COFINS = ValorSped(Row("VL_BC_COFINS")),
                .ALIQ_COFINS = ValorSped(Row("ALIQ_COFINS"), 4), .VL_COFINS = ValorSped(Row("VL_COFINS")),
                .COD_CTA = TextoCampo(Row("COD_CTA")), .COD_CCUS = TextoCampo(Row("COD_CCUS")),
                .DESC_BEM_IMOB = TextoCampo(Row("DESC_BEM_IMOB")), .COD_FILIAL = Row("CD_FILIAL").ToString})
        Next
    End Sub

    ''' <summary>
    ''' The items of block D's entries in the period (the form's block D query: TP_MOV 29, 47 or 63,
    ''' not flagged to skip SPED), with their invoice's totals, of the communication models (21, 22)
    ''' or of every other model; ordered by invoice, then item.
    ''' </summary>
    Private Function NotasBlocoD(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date, ByVal Comunicacao As Boolean) As DataRowCollection
        Dim Ds As New DataSet
        Dim Sql As String = "SELECT N.CD_FILIAL, N.CD_NF, N.NF_NF, N.SERIE, N.MODELO, N.CD_FORN, N.DT_EMI, N.DT_ENT, N.CHV_NFE," &
            " N.TP_FRETE, N.VLR_TOT_NF, N.VLR_DESC, I.CD_IT, I.VLR_TOT_IT, I.NAT_BC_CRED, I.IND_NAT_FRT, I.CST_PIS, I.VLR_BASE_PIS," &
            " I.ALIQ_PIS, I.VLR_PIS, I.CST_COFINS, I.VLR_BASE_COFINS, I.ALIQ_COFINS, I.VLR_COFINS," &
            " (SELECT SUM(T.VLR_BASE_ICMS) FROM EST_NF_ENT_IT T WHERE T.CD_EMP = N.CD_EMP AND T.CD_FILIAL = N.CD_FILIAL AND T.CD_NF = N.CD_NF) AS BASE_ICMS_NF," &
            " (SELECT SUM(T.VLR_ICMS) FROM EST_NF_ENT_IT T WHERE T.CD_EMP = N.CD_EMP AND T.CD_FILIAL = N.CD_FILIAL AND T.CD_NF = N.CD_NF) AS ICMS_NF," &
            " (SELECT SUM(T.VLR_PIS) FROM EST_NF_ENT_IT T WHERE T.CD_EMP = N.CD_EMP AND T.CD_FILIAL = N.CD_FILIAL AND T.CD_NF = N.CD_NF) AS PIS_NF," &
            " (SELECT SUM(T.VLR_COFINS) FROM EST_NF_ENT_IT T WHERE T.CD_EMP = N.CD_EMP AND T.CD_FILIAL = N.CD_FILIAL AND T.CD_NF = N.CD_NF) AS COFINS_NF" &
            " FROM EST_NF_ENT N INNER JOIN EST_NF_ENT_IT I ON I.CD_EMP = N.CD_EMP AND I.CD_FILIAL = N.CD_FILIAL AND I.CD_NF = N.CD_NF" &
            " INNER JOIN GLB_MOV_OP M ON M.CD_MOV_OP = N.CD_NT_MOV" &
            " WHERE N.CD_EMP = 1 AND N.CD_FILIAL IN ( " & CodFil & ")" &
            " AND N.DT_ENT BETWEEN @DtIni AND @DtFim AND M.TP_MOV IN (29,47,63) AND M.FLAG_NAO_GERAR_ARQ_SPED = 0" &
            " AND " & If(Comunicacao, "", "NOT ") & "ISNULL(N.MODELO,'') IN ('21','22')" &
            " ORDER BY N.CD_FILIAL, N.CD_NF, I.CD_IT"
        RetornaRegistro(Ds, Sql, ParametrosPeriodo(DtIni, DtFim))
        Return Ds.Tables(0).Rows
    End Function

    ''' <summary>The rows of one of the CTB_EFD_F tables of the branches of CodFil dated in the period.</summary>
    Private Function LinhasBlocoF(ByVal Tabela As String, ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date) As DataRowCollection
        Dim Ds As New DataSet
        RetornaRegistro(Ds, "SELECT * FROM " & Tabela & " WHERE CD_EMP = 1 AND CD_FILIAL IN ( " & CodFil & ")" &
                        " AND DT_OPER BETWEEN @DtIni AND @DtFim ORDER BY CD_FILIAL, DT_OPER", ParametrosPeriodo(DtIni, DtFim))
        Return Ds.Tables(0).Rows
    End Function

    ''' <summary>The supplier as block 0's 0150 codes it: "F" and its code.</summary>
    Private Function ParticipanteDF(ByVal CdForn As Object) As String
        Return If(IsDBNull(CdForn), "", "F" & CdForn.ToString)
    End Function
End Module
