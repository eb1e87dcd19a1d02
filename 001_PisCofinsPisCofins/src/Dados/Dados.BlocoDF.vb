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
                    .IND_OPER = "0", .IND_EMIT = "1", .COD_PART = ParticipanteDF(Row("CD_FORN")), .COD_MOD = TextoDF(Row("MODELO")),
                    .COD_SIT = "00", .SER = TextoDF(Row("SERIE")), .SUBSER = "", .NUM_DOC = TextoDF(Row("NF_NF")),
                    .CHV_CTE = TextoDF(Row("CHV_NFE")), .DT_DOC = DataDF(Row("DT_EMI")), .DT_A_P = DataDF(Row("DT_ENT")),
                    .TP_CTe = "", .CHV_CTE_REF = "", .VL_DOC = ValorDF(Row("VLR_TOT_NF")), .VL_DESC = ValorDF(Row("VLR_DESC")),
                    .IND_FRT = TextoDF(Row("TP_FRETE")), .VL_SERV = ValorDF(Row("VLR_TOT_NF")),
                    .VL_BC_ICMS = ValorDF(Row("BASE_ICMS_NF")), .VL_ICMS = ValorDF(Row("ICMS_NF")), .VL_NT = ValorDF(0),
                    .COD_INF = "", .COD_CTA = CodCta, .COD_FILIAL = Row("CD_FILIAL").ToString}
                RegSped.D100.Add(Doc)
            End If
            Doc.D101.Add(New Registros.RegD101 With {
                .IND_NAT_FRT = TextoDF(Row("IND_NAT_FRT")), .VL_ITEM = ValorDF(Row("VLR_TOT_IT")), .CST_PIS = TextoDF(Row("CST_PIS")),
                .NAT_BC_CRED = TextoDF(Row("NAT_BC_CRED")), .VL_BC_PIS = ValorDF(Row("VLR_BASE_PIS")),
                .ALIQ_PIS = ValorDF(Row("ALIQ_PIS"), 4), .VL_PIS = ValorDF(Row("VLR_PIS")), .COD_CTA = CodCta})
            Doc.D105.Add(New Registros.RegD105 With {
                .IND_NAT_FRT = TextoDF(Row("IND_NAT_FRT")), .VL_ITEM = ValorDF(Row("VLR_TOT_IT")), .CST_COFINS = TextoDF(Row("CST_COFINS")),
                .NAT_BC_CRED = TextoDF(Row("NAT_BC_CRED")), .VL_BC_COFINS = ValorDF(Row("VLR_BASE_COFINS")),
                .ALIQ_COFINS = ValorDF(Row("ALIQ_COFINS"), 4), .VL_COFINS = ValorDF(Row("VLR_COFINS")), .COD_CTA = CodCta})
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
                    .COD_MOD = TextoDF(Row("MODELO")), .COD_SIT = "00", .SER = TextoDF(Row("SERIE")), .SUBSER = "",
                    .NUM_DOC = TextoDF(Row("NF_NF")), .DT_DOC = DataDF(Row("DT_EMI")), .DT_A_P = DataDF(Row("DT_ENT")),
                    .VL_DOC = ValorDF(Row("VLR_TOT_NF")), .VL_DESC = ValorDF(Row("VLR_DESC")), .VL_SERV = ValorDF(Row("VLR_TOT_NF")),
                    .VL_SERV_NT = ValorDF(0), .VL_TERC = ValorDF(0), .VL_DA = ValorDF(0),
                    .VL_BC_ICMS = ValorDF(Row("BASE_ICMS_NF")), .VL_ICMS = ValorDF(Row("ICMS_NF")), .COD_INF = "",
                    .VL_PIS = ValorDF(Row("PIS_NF")), .VL_COFINS = ValorDF(Row("COFINS_NF")), .CHV_NFE = TextoDF(Row("CHV_NFE")),
                    .COD_FILIAL = Row("CD_FILIAL").ToString}
                RegSped.D500.Add(Doc)
            End If
            Doc.D501.Add(New Registros.RegD501 With {
                .CST_PIS = TextoDF(Row("CST_PIS")), .VL_ITEM = ValorDF(Row("VLR_TOT_IT")), .NAT_BC_CRED = TextoDF(Row("NAT_BC_CRED")),
                .VL_BC_PIS = ValorDF(Row("VLR_BASE_PIS")), .ALIQ_PIS = ValorDF(Row("ALIQ_PIS"), 4),
                .VL_PIS = ValorDF(Row("VLR_PIS")), .COD_CTA = CodCta})
            Doc.D505.Add(New Registros.RegD505 With {
                .CST_COFINS = TextoDF(Row("CST_COFINS")), .VL_ITEM = ValorDF(Row("VLR_TOT_IT")), .NAT_BC_CRED = TextoDF(Row("NAT_BC_CRED")),
                .VL_BC_COFINS = ValorDF(Row("VLR_BASE_COFINS")), .ALIQ_COFINS = ValorDF(Row("ALIQ_COFINS"), 4),
                .VL_COFINS = ValorDF(Row("VLR_COFINS")), .COD_CTA = CodCta})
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
                .IND_OPER = TextoDF(Row("IND_OPER")), .COD_PART = TextoDF(Row("COD_PART")), .COD_ITEM = TextoDF(Row("COD_ITEM")),
                .DT_OPER = DataDF(Row("DT_OPER")), .VL_OPER = ValorDF(Row("VL_OPER")),
                .CST_PIS = TextoDF(Row("CST_PIS")), .VL_BC_PIS = ValorDF(Row("VL_BC_PIS")), .ALIQ_PIS = ValorDF(Row("ALIQ_PIS"), 4),
                .VL_PIS = ValorDF(Row("VL_PIS")), .CST_COFINS = TextoDF(Row("CST_COFINS")), .VL_BC_COFINS = ValorDF(Row("VL_BC_COFINS")),
                .ALIQ_COFINS = ValorDF(Row("ALIQ_COFINS"), 4), .VL_COFINS = ValorDF(Row("VL_COFINS")),
                .NAT_BC_CRED = TextoDF(Row("NAT_BC_CRED")), .IND_ORIG_CRED = TextoDF(Row("IND_ORIG_CRED")),
                .COD_CTA = TextoDF(Row("COD_CTA")), .COD_CCUS = TextoDF(Row("COD_CCUS")),
                .DESC_DOC_OPER = TextoDF(Row("DESC_DOC_OPER")), .COD_FILIAL = Row("CD_FILIAL").ToString})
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
                .NAT_BC_CRED = TextoDF(Row("NAT_BC_CRED")), .IDENT_BEM_IMOB = TextoDF(Row("IDENT_BEM_IMOB")),
                .IND_ORIG_CRED = TextoDF(Row("IND_ORIG_CRED")), .IND_UTIL_BEM_IMOB = TextoDF(Row("IND_UTIL_BEM_IMOB")),
                .VL_OPER_DEP = ValorDF(Row("VL_OPER_DEP")), .PARC_OPER_NAO_BC_CRED = ValorDF(Row("PARC_OPER_NAO_BC_CRED")),
                .CST_PIS = TextoDF(Row("CST_PIS")), .VL_BC_PIS = ValorDF(Row("VL_BC_PIS")), .ALIQ_PIS = ValorDF(Row("ALIQ_PIS"), 4),
                .VL_PIS = ValorDF(Row("VL_PIS")), .CST_COFINS = TextoDF(Row("CST_COFINS")), .VL_BC_COFINS = ValorDF(Row("VL_BC_COFINS")),
                .ALIQ_COFINS = ValorDF(Row("ALIQ_COFINS"), 4), .VL_COFINS = ValorDF(Row("VL_COFINS")),
                .COD_CTA = TextoDF(Row("COD_CTA")), .COD_CCUS = TextoDF(Row("COD_CCUS")),
                .DESC_BEM_IMOB = TextoDF(Row("DESC_BEM_IMOB")), .COD_FILIAL = Row("CD_FILIAL").ToString})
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
        RetornaRegistro(Ds, Sql, ParametrosPeriodoDF(DtIni, DtFim))
        Return Ds.Tables(0).Rows
    End Function

    ''' <summary>The rows of one of the CTB_EFD_F tables of the branches of CodFil dated in the period.</summary>
    Private Function LinhasBlocoF(ByVal Tabela As String, ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date) As DataRowCollection
        Dim Ds As New DataSet
        RetornaRegistro(Ds, "SELECT * FROM " & Tabela & " WHERE CD_EMP = 1 AND CD_FILIAL IN ( " & CodFil & ")" &
                        " AND DT_OPER BETWEEN @DtIni AND @DtFim ORDER BY CD_FILIAL, DT_OPER", ParametrosPeriodoDF(DtIni, DtFim))
        Return Ds.Tables(0).Rows
    End Function

    Private Function ParametrosPeriodoDF(ByVal DtIni As Date, ByVal DtFim As Date) As List(Of Parametros)
        Return New List(Of Parametros) From {
            New Parametros With {.Campo = "@DtIni", .ValorCampo = DtIni.ToString("dd/MM/yyyy"), .TipoCampos = TipoCampos.Data},
            New Parametros With {.Campo = "@DtFim", .ValorCampo = DtFim.ToString("dd/MM/yyyy"), .TipoCampos = TipoCampos.Data}}
    End Function

    ''' <summary>An amount as the file writes it: comma decimals, 2 places (rates 4).</summary>
    Private Function ValorDF(ByVal Valor As Object, Optional ByVal Casas As Integer = 2) As String
        If IsDBNull(Valor) Then Valor = 0
        Return CDec(Valor).ToString("F" & Casas, Globalization.CultureInfo.GetCultureInfo("pt-BR"))
    End Function

    ''' <summary>The supplier as block 0's 0150 codes it: "F" and its code.</summary>
    Private Function ParticipanteDF(ByVal CdForn As Object) As String
        Return If(IsDBNull(CdForn), "", "F" & CdForn.ToString)
    End Function

    Private Function TextoDF(ByVal Valor As Object) As String
        Return If(IsDBNull(Valor), "", Valor.ToString.Trim)
    End Function

    Private Function DataDF(ByVal Valor As Object) As String
        Return If(IsDBNull(Valor), "", CDate(Valor).ToString("ddMMyyyy"))
    End Function
End Module
