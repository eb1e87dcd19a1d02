Partial Module Dados
    ' 0110 is written once per file; Empresa, called once at the start of a file, clears it.
    Private Registro0110Feito As Boolean

    ''' <summary>Parameter list of the block 0 queries: the period and @Regime.</summary>
    Private Function ParametrosBloco0(ByVal DtIni As Date, ByVal DtFim As Date, Optional ByVal Regime As Integer = 0) As List(Of Parametros)
        Dim Lista As List(Of Parametros) = ParametrosPeriodo(DtIni, DtFim)
        Lista.Add(New Parametros With {.Campo = "@Regime", .ValorCampo = Regime.ToString, .TipoCampos = TipoCampos.NumeroInt})
        Return Lista
    End Function

    ''' <summary>
    ''' SqlFil: the selected branches with entries, exits or till sales in the period, each row with
    ''' cd_filial, CGC and REGIME_APURAC. Mode 0 gives one row a branch; mode 1, when branches are
    ''' grouped, one row a CNPJ (its lowest branch code). The form runs it as it stands, so the
    ''' dates go in as literals, like the form's own queries.
    ''' </summary>
    Public Sub PesquisaRegistros(ByVal DtIni As Date, ByVal DtFim As Date, ByVal CodFil As String, ByVal Modo As Integer)
        ' The same Periodo text is pasted into all three EXISTS tests, so entries, exits and till
        ' sales are checked against one identical range; the dates go in as MM/dd/yyyy literals
        ' from Retorna_Data, not as parameters.
        Dim Periodo As String = " BETWEEN " & Retorna_Data(DtIni, "MM/dd/yyyy") & " AND " & Retorna_Data(DtFim, "MM/dd/yyyy")
        ' CodFil is pasted straight into IN, so it must be a comma-separated list of at least one
        ' branch code, as "4,7".
        Dim Origem As String = " FROM PRC_FILIAL F WHERE F.CD_EMP = 1 AND F.CD_FILIAL IN ( " & CodFil & ")"
        ' A branch qualifies on any entry of the period, with no status test; exits need STS_NF =
        ' 0 and till sales ST_VD = 0. The OR chain stays inside the parenthesis opened here, which
        ' the last line closes.
        Origem &= " AND (EXISTS (SELECT E.CD_NF FROM EST_NF_ENT E WHERE E.CD_EMP = F.CD_EMP AND E.CD_FILIAL = F.CD_FILIAL AND E.DT_ENT" & Periodo & ")"
        Origem &= " OR EXISTS (SELECT S.CD_NF FROM EST_NF_SAI S WHERE S.CD_EMP = F.CD_EMP AND S.CD_FILIAL = F.CD_FILIAL AND S.STS_NF = 0 AND S.DT_EMI_NF" & Periodo & ")"
        Origem &= " OR EXISTS (SELECT V.CD_VD FROM PDV_VD V WHERE V.CD_EMP = F.CD_EMP AND V.CD_FILIAL = F.CD_FILIAL AND V.ST_VD = 0 AND V.DT_VD" & Periodo & "))"
        ' Mode 1 groups only while AgrupaFiliais is positive; with AgrupaFiliais at zero, mode 1
        ' falls back to the one-row-a-branch query.
        If Modo = 1 And AgrupaFiliais > 0 Then
            ' MAX of the regime decides for the whole CNPJ. Example: branches 3 (regime 0) and 5
            ' (regime 1) with one CGC give a single row, CD_FILIAL 3 and REGIME_APURAC 1. A null
            ' regime counts as 0.
            SqlFil = "SELECT MIN(F.CD_FILIAL) CD_FILIAL, F.CGC, MAX(ISNULL(F.TP_REGIME_APURAC_PIS_COFINS,0)) REGIME_APURAC" & Origem & " GROUP BY F.CGC ORDER BY MIN(F.CD_FILIAL)"
        Else
            SqlFil = "SELECT F.CD_FILIAL, F.CGC, ISNULL(F.TP_REGIME_APURAC_PIS_COFINS,0) REGIME_APURAC" & Origem & " ORDER BY F.CD_FILIAL"
        End If
    End Sub

    ''' <summary>The branch codes that share the CNPJ, as "1,2"; FiliL_Rep_Agrup takes the lowest.</summary>
    Public Function BuscaFiliaisAgrupadas(ByVal Cgc As String) As String
        Dim Ds As New DataSet
        Dim Lista As New List(Of String)
        ' The ORDER BY makes the first row the lowest code. Example: branches 7 and 4 with this
        ' CGC give "4,7" and FiliL_Rep_Agrup = 4.
        If RetornaRegistro(Ds, "SELECT CD_FILIAL FROM PRC_FILIAL WHERE CD_EMP = 1 AND CGC = @Cgc ORDER BY CD_FILIAL",
                           New List(Of Parametros) From {New Parametros With {.Campo = "@Cgc", .ValorCampo = Cgc, .TipoCampos = TipoCampos.TextoStr}}) Then
            For Each Linha As DataRow In Ds.Tables(0).Rows
                Lista.Add(Linha("CD_FILIAL").ToString)
            Next
            ' FiliL_Rep_Agrup becomes the COD_FILIAL of every A100 and C100 built after this call.
            ' When RetornaRegistro reports nothing, it keeps its previous value and the function
            ' returns an empty string.
            FiliL_Rep_Agrup = CInt(Lista(0))
        End If
        Return String.Join(",", Lista)
    End Function

    ''' <summary>0000 and 0001 from the company and the form's choices; NomeFilial from the first selected branch.</summary>
    Public Sub Empresa(ByVal CodEmp As Integer, ByVal DtFim As Date, ByVal CodFil As String)
        Dim Ds As New DataSet
        Dim Frm = FRM_PISCOFINS
        ' The flag is cleared here so that the first Estabelecimentos call of the new file writes
        ' 0110 again.
        Registro0110Feito = False
        ' Periods ending on or after the literal cut-off date get layout code 6, others 3.
        ' ToString("000") writes them as "006" or "003", and the same value feeds COD_VERSAO of
        ' 0110.
        CodVersao = If(DtFim >= #1/1/2019#, 6, 3)
        Dim Par = New List(Of Parametros) From {New Parametros With {.Campo = "@CodEmp", .ValorCampo = CodEmp.ToString, .TipoCampos = TipoCampos.NumeroInt}}
        ' Without a company row, 0000 and 0001 stay as they were and only NomeFilial is set below.
        If RetornaRegistro(Ds, "SELECT NM_EMP, CGC, UF, CD_MUN_IBGE, SUFRAMA FROM PRC_EMP WHERE CD_EMP = @CodEmp", Par) Then
            Dim Linha = Ds.Tables(0).Rows(0)
            ' TIPO_ESCRIT is the combo index; index 1 also carries the previous receipt number.
            ' DT_INI is parsed from the form's masked text, not taken from a parameter. IND_NAT_PJ
            ' is the index in two digits (1 gives "01"), and IND_ATIV is the first character of
            ' the combo text.
            RegSped.R0000 = New Registros.Reg0000 With {
                .COD_VER = CodVersao.ToString("000"), .TIPO_ESCRIT = Frm.CBO_TP_ESCRT.SelectedIndex.ToString, .IND_SIT_ESP = "",
                .NUM_REC_ANTERIOR = If(Frm.CBO_TP_ESCRT.SelectedIndex = 1, Frm.TXT_RECBIBO.Text, ""),
                .DT_INI = Date.Parse(Frm.MSK_DT_INI.Text).ToString("ddMMyyyy"), .DT_FIN = DtFim.ToString("ddMMyyyy"),
                .NOME = TextoCampo(Linha("NM_EMP")), .CNPJ = Limpa_Numeros(TextoCampo(Linha("CGC"))), .UF = TextoCampo(Linha("UF")),
                .COD_MUN = TextoCampo(Linha("CD_MUN_IBGE")), .SUFRAMA = TextoCampo(Linha("SUFRAMA")),
                .IND_NAT_PJ = Frm.CBO_NAT_PES.SelectedIndex.ToString("00"), .IND_ATIV = Left(Frm.CBO_ATIV.Text, 1)}
            RegSped.R0001 = New Registros.Reg0001 With {.IND_MOV = "0"}
        End If
        ' Only the first code of the list is used; "4,7" looks up branch 4. The code is
        ' concatenated into the filter text passed to ValorcampoTabela.
        NomeFilial = ValorcampoTabela("PRC_FILIAL", "NM_FILIAL", "CD_EMP = 1 AND CD_FILIAL = " & Split(CodFil, ",")(0))
    End Sub

    ''' <summary>0100, the company's accountant.</summary>
    Public Sub Contabilista(ByVal CodEmp As Integer)
        Dim Ds As New DataSet
        Dim Par = New List(Of Parametros) From {New Parametros With {.Campo = "@CodEmp", .ValorCampo = CodEmp.ToString, .TipoCampos = TipoCampos.NumeroInt}}
        ' When no accountant row exists for the company, R0100 is left untouched.
        If RetornaRegistro(Ds, "SELECT NM_CONTAB, CPF, CRC, CNPJ, CEP, ENDERECO, NUMERO, COMPL, BAIRRO, FONE, FAX, EMAIL, CD_MUN_IBGE FROM PRC_CONTABILISTA WHERE CD_EMP = @CodEmp", Par) Then
            Dim L = Ds.Tables(0).Rows(0)
            RegSped.R0100 = New Registros.Reg0100 With {
                .NOME = TextoCampo(L("NM_CONTAB")), .CPF = Limpa_Numeros(TextoCampo(L("CPF"))), .CRC = TextoCampo(L("CRC")),
                .CNPJ = Limpa_Numeros(TextoCampo(L("CNPJ"))), .CEP = Limpa_Numeros(TextoCampo(L("CEP"))), .ENDERECO = TextoCampo(L("ENDERECO")),
                .NUM = TextoCampo(L("NUMERO")), .COMPL = TextoCampo(L("COMPL")), .BAIRRO = TextoCampo(L("BAIRRO")),
                .FONE = Limpa_Numeros(TextoCampo(L("FONE"))), .FAX = Limpa_Numeros(TextoCampo(L("FAX"))), .EMAIL = TextoCampo(L("EMAIL")),
                .COD_MUN = TextoCampo(L("CD_MUN_IBGE"))}
        End If
    End Sub

    ''' <summary>
    ''' 0110 (once a file) from the branch's regime and the form's apropriação and tipo de contribuição,
    ''' 0111 with the period's gross revenue when apportioning, 0140 for the branch.
    ''' </summary>
    Public Sub Estabelecimentos(ByVal CodEmp As Integer, ByVal CodFil As Integer, ByVal DtIni As Date, ByVal DtFim As Date)
        Dim Ds As New DataSet
        ' Par holds @DtIni, @DtFim and @Regime (0) plus @CodFil. The same list is reused by the
        ' 0111 revenue query, which binds only the dates.
        Dim Par = ParametrosBloco0(DtIni, DtFim)
        Par.Add(New Parametros With {.Campo = "@CodFil", .ValorCampo = CodFil.ToString, .TipoCampos = TipoCampos.NumeroInt})
        ' A missing branch row ends the call before 0110 and 0140, and the flag stays False, so
        ' the next branch processed can still write 0110.
        If Not RetornaRegistro(Ds, "SELECT CD_FILIAL, NM_FILIAL, CGC, UF, IE, CD_MUN_IBGE, IM, SUFRAMA, ISNULL(TP_REGIME_APURAC_PIS_COFINS,0) REGIME FROM PRC_FILIAL WHERE CD_EMP = 1 AND CD_FILIAL = @CodFil", Par) Then Exit Sub
        Dim L = Ds.Tables(0).Rows(0)
        ' Only the first branch processed in a file reaches this block, so that branch's regime
        ' sets COD_INC_TRIB for the whole file.
        If Not Registro0110Feito Then
            ' Only REGIME 1 counts as cumulative, giving COD_INC_TRIB "2" and IND_REG_CUM "9". Any
            ' other value, including a null read as 0, gives "1" and an empty IND_REG_CUM.
            Dim Cumulativo As Boolean = CInt(L("REGIME")) = 1
            ' Both indicators are the combo index plus one, so the first entry is "1" and the
            ' second is "2".
            RegSped.R0110 = New Registros.Reg0110 With {.COD_INC_TRIB = If(Cumulativo, "2", "1"),
                .IND_APRO_CRED = (FRM_PISCOFINS.CBO_APROP_CRED.SelectedIndex + 1).ToString,
                .COD_TIPO_CONT = (FRM_PISCOFINS.CBO_TP_CONTRIB.SelectedIndex + 1).ToString,
                .IND_REG_CUM = If(Cumulativo, "9", ""), .COD_VERSAO = CodVersao.ToString("000")}
            Registro0110Feito = True
            ' Gross revenue (0111) is only computed when the second apportionment option is
            ' chosen.
            If RegSped.R0110.IND_APRO_CRED = "2" Then
                Dim Rec As New DataSet
                ' Each item's total goes to TRIB when its PIS plus COFINS is above zero, otherwise
                ' to NT. The filter covers all valid exits of CD_EMP 1 in the period; it does not
                ' restrict by @CodFil.
                RetornaRegistro(Rec, "SELECT SUM(CASE WHEN I.VLR_PIS + I.VLR_COFINS > 0 THEN I.VLR_TOT_IT ELSE 0 END) TRIB, SUM(CASE WHEN I.VLR_PIS + I.VLR_COFINS > 0 THEN 0 ELSE I.VLR_TOT_IT END) NT" &
                    " FROM EST_NF_SAI N INNER JOIN EST_NF_SAI_IT I ON N.CD_EMP = I.CD_EMP AND N.CD_FILIAL = I.CD_FILIAL AND N.CD_NF = I.CD_NF" &
                    " WHERE N.CD_EMP = 1 AND N.STS_NF = 0 AND N.DT_EMI_NF BETWEEN @DtIni AND @DtFim", Par)
                ' SUM over no rows yields NULL, which is read as 0 here.
                Dim Trib = If(IsDBNull(Rec.Tables(0).Rows(0)("TRIB")), 0D, CDec(Rec.Tables(0).Rows(0)("TRIB")))
                Dim NT = If(IsDBNull(Rec.Tables(0).Rows(0)("NT")), 0D, CDec(Rec.Tables(0).Rows(0)("NT")))
                ' Example: taxed items of 100 and untaxed items of 40 give 100.00, 40.00 and a
                ' total of 140.00. ToString("0.00") uses the current culture's separator, while
                ' the fixed fields are literal "0,00".
                RegSped.R0111 = New Registros.Reg0111 With {.REC_BRU_NCUM_TRIB_MI = Trib.ToString("0.00"), .REC_BRU_NCUM_NT_MI = NT.ToString("0.00"),
                    .REC_BRU_NCUM_EXP = "0,00", .REC_BRU_CUM = "0,00", .REC_BRU_TOTAL = (Trib + NT).ToString("0.00")}
            End If
        End If
        ' 0140 is added on every call, one per branch processed, unlike 0110.
        RegSped.R0140.Add(New Registros.Reg0140 With {.COD_EST = L("CD_FILIAL").ToString, .NOME = TextoCampo(L("NM_FILIAL")),
            .CNPJ = Limpa_Numeros(TextoCampo(L("CGC"))), .UF = TextoCampo(L("UF")), .IE = Limpa_Numeros(TextoCampo(L("IE"))),
            .COD_MUN = TextoCampo(L("CD_MUN_IBGE")), .IM = TextoCampo(L("IM")), .SUFRAMA = TextoCampo(L("SUFRAMA"))})
    End Sub

    ''' <summary>
    ''' 0150 for the customers of the branches' exits and, in the non-cumulative regime (0), the
    ''' suppliers of their entries. COD_PART is "C" or "F" followed by the customer or supplier code.
    ''' The rows (COD_PART, CD_PART, TP_PART 0 customer / 1 supplier, ...) are returned.
    ''' </summary>
    Public Function Clientes(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date, ByVal Modo As Integer, ByVal Regime As Integer) As DataSet
        Dim Ds As New DataSet
        ' TP_PART keeps customer 5 and supplier 5 apart, and UNION drops identical rows. ORDER BY
        ' 2, 1 lists customers (0) before suppliers (1), each by code.
        Dim Sql As String = "SELECT C.CD_CLI CD_PART, 0 TP_PART, C.NM_CLI NOME, C.CGC, C.IE, C.CD_MUN_IBGE, C.SUFRAMA, C.ENDERECO, C.NUMERO, C.COMPL, C.BAIRRO, C.CD_PAIS FROM EST_CLIENTE C" &
            " WHERE C.CD_CLI IN (SELECT N.CD_CLI FROM EST_NF_SAI N WHERE N.CD_EMP = 1 AND N.CD_FILIAL IN ( " & CodFil & ") AND N.STS_NF = 0 AND N.DT_EMI_NF BETWEEN @DtIni AND @DtFim)" &
            " UNION SELECT F.CD_FORN, 1, F.NM_FORN, F.CGC, F.IE, F.CD_MUN_IBGE, F.SUFRAMA, F.ENDERECO, F.NUMERO, F.COMPL, F.BAIRRO, F.CD_PAIS FROM EST_FORNECEDOR F" &
            " WHERE @Regime = 0 AND F.CD_FORN IN (SELECT N.CD_FORN FROM EST_NF_ENT N WHERE N.CD_EMP = 1 AND N.CD_FILIAL IN ( " & CodFil & ") AND N.DT_ENT BETWEEN @DtIni AND @DtFim)" &
            " ORDER BY 2, 1"
        ' A non-zero Regime makes the supplier half's "@Regime = 0" test false, so only customers
        ' come back.
        RetornaRegistro(Ds, Sql, ParametrosBloco0(DtIni, DtFim, Regime))
        ' With no table, the empty DataSet is returned without the COD_PART column, and no 0150 is
        ' added.
        If Ds.Tables.Count = 0 Then Return Ds
        ' COD_PART is added to the returned rows as well, so the caller sees the same code that
        ' 0150 gets.
        Ds.Tables(0).Columns.Add("COD_PART")
        For Each L As DataRow In Ds.Tables(0).Rows
            ' Example: TP_PART 1 with CD_PART 42 gives "F42", the form PartAC builds for A100,
            ' C100 and C500.
            L("COD_PART") = If(CInt(L("TP_PART")) = 0, "C", "F") & L("CD_PART").ToString
            ' The digit count chooses the field: 14 goes to CNPJ, 11 to CPF, and any other length
            ' leaves both empty.
            Dim Doc As String = Limpa_Numeros(TextoCampo(L("CGC")))
            RegSped.R0150.Add(New Registros.Reg0150 With {.COD_PART = L("COD_PART").ToString, .NOME = TextoCampo(L("NOME")),
                .COD_PAIS = If(TextoCampo(L("CD_PAIS")) = "", "01058", TextoCampo(L("CD_PAIS"))),
                .CNPJ = If(Doc.Length = 14, Doc, ""), .CPF = If(Doc.Length = 11, Doc, ""), .IE = Limpa_Numeros(TextoCampo(L("IE"))),
                .COD_MUN = TextoCampo(L("CD_MUN_IBGE")), .SUFRAMA = TextoCampo(L("SUFRAMA")), .ENDERECO = TextoCampo(L("ENDERECO")),
                .NUM = TextoCampo(L("NUMERO")), .COMPL = TextoCampo(L("COMPL")), .BAIRRO = TextoCampo(L("BAIRRO"))})
            ' Contador0150 only grows here; it is not reset in this module.
            Contador0150 += 1
        Next
        Return Ds
    End Function

    ''' <summary>0400 for the operation natures of the items of the period (entries only in regime 0).</summary>
    Public Sub Natureza(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date, ByVal Regime As Integer)
        Dim Ds As New DataSet
        ' IN over the union lists each nature once, even when both exits and entries use it. The
        ' entry half contributes only when @Regime = 0.
        Dim Sql As String = "SELECT O.CD_NT_OP, O.NM_NT_OP FROM GLB_NT_OP O WHERE O.CD_NT_OP IN (" &
            "SELECT I.CD_NT_OP FROM EST_NF_SAI N INNER JOIN EST_NF_SAI_IT I ON N.CD_EMP = I.CD_EMP AND N.CD_FILIAL = I.CD_FILIAL AND N.CD_NF = I.CD_NF" &
            " WHERE N.CD_EMP = 1 AND N.CD_FILIAL IN ( " & CodFil & ") AND N.STS_NF = 0 AND N.DT_EMI_NF BETWEEN @DtIni AND @DtFim" &
            " UNION SELECT I.CD_NT_OP FROM EST_NF_ENT N INNER JOIN EST_NF_ENT_IT I ON N.CD_EMP = I.CD_EMP AND N.CD_FILIAL = I.CD_FILIAL AND N.CD_NF = I.CD_NF" &
            " WHERE @Regime = 0 AND N.CD_EMP = 1 AND N.CD_FILIAL IN ( " & CodFil & ") AND N.DT_ENT BETWEEN @DtIni AND @DtFim) ORDER BY O.CD_NT_OP"
        If RetornaRegistro(Ds, Sql, ParametrosBloco0(DtIni, DtFim, Regime)) Then
            For Each L As DataRow In Ds.Tables(0).Rows
                RegSped.R0400.Add(New Registros.Reg0400 With {.COD_NAT = L("CD_NT_OP").ToString, .DESCR_NAT = TextoCampo(L("NM_NT_OP"))})
                ' Counts 0400 lines alongside the records added.
                Contador0400 += 1
            Next
        End If
    End Sub

    ''' <summary>
    ''' 0200 for the products of the period's exits, till sales and (regime 0) entries, with 0205,
    ''' 0206 and 0208 where the product holds them. Sales of SAT tills are left out only when
    ''' RetiraSat is set and IncluiSat is not. UNID_INV is the unit "01" that the form writes in 0190.
    ''' </summary>
    Public Sub Produtos(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date, ByVal Modo As Integer, ByVal Regime As Integer, Optional ByVal RetiraSat As Integer = 0, Optional ByVal IncluiSat As Integer = 0)
        Dim Ds As New DataSet
        Dim Par = ParametrosBloco0(DtIni, DtFim, Regime)
        ' SAT sales are dropped only for RetiraSat 1 with IncluiSat 0. Example: (1, 1) binds "0",
        ' so SAT tills stay in.
        Par.Add(New Parametros With {.Campo = "@SemSat", .ValorCampo = If(RetiraSat = 1 And IncluiSat = 0, "1", "0"), .TipoCampos = TipoCampos.NumeroInt})
        ' P.* brings every product column, so DS_PROD_ANT, CD_ANP, CD_TAB_BEB and the others read
        ' below must exist on EST_PRODUTO. The till half joins PDV_CX only to test FLAG_SAT, with
        ' null read as non-SAT.
        Dim Sql As String = "SELECT P.* FROM EST_PRODUTO P WHERE P.CD_PROD IN (" &
            "SELECT I.CD_PROD FROM EST_NF_SAI N INNER JOIN EST_NF_SAI_IT I ON N.CD_EMP = I.CD_EMP AND N.CD_FILIAL = I.CD_FILIAL AND N.CD_NF = I.CD_NF" &
            " WHERE N.CD_EMP = 1 AND N.CD_FILIAL IN ( " & CodFil & ") AND N.STS_NF = 0 AND N.DT_EMI_NF BETWEEN @DtIni AND @DtFim" &
            " UNION SELECT I.CD_PROD FROM EST_NF_ENT N INNER JOIN EST_NF_ENT_IT I ON N.CD_EMP = I.CD_EMP AND N.CD_FILIAL = I.CD_FILIAL AND N.CD_NF = I.CD_NF" &
            " WHERE @Regime = 0 AND N.CD_EMP = 1 AND N.CD_FILIAL IN ( " & CodFil & ") AND N.DT_ENT BETWEEN @DtIni AND @DtFim" &
            " UNION SELECT I.CD_PROD FROM PDV_VD V INNER JOIN PDV_VD_IT I ON V.CD_EMP = I.CD_EMP AND V.CD_FILIAL = I.CD_FILIAL AND V.CD_VD = I.CD_VD AND V.DT_VD = I.DT_VD" &
            " INNER JOIN PDV_CX X ON V.CD_EMP = X.CD_EMP AND V.CD_FILIAL = X.CD_FILIAL AND V.CD_CX = X.CD_CX" &
            " WHERE V.CD_EMP = 1 AND V.CD_FILIAL IN ( " & CodFil & ") AND V.ST_VD = 0 AND V.DT_VD BETWEEN @DtIni AND @DtFim" &
            " AND (@SemSat = 0 OR ISNULL(X.FLAG_SAT,0) = 0)) ORDER BY P.CD_PROD"
        If Not RetornaRegistro(Ds, Sql, Par) Then Exit Sub
        For Each L As DataRow In Ds.Tables(0).Rows
            ' COD_GEN is the first two characters of the NCM; "22021000" gives "22".
            RegSped.R0200.Add(New Registros.Reg0200 With {.COD_ITEM = L("CD_PROD").ToString, .DESCR_ITEM = TextoCampo(L("DS_PROD")),
                .COD_BARRA = TextoCampo(L("COD_BARRA")), .COD_ANT_ITEM = "", .UNID_INV = "01", .TIPO_ITEM = TextoCampo(L("TP_ITEM")),
                .COD_NCM = TextoCampo(L("NCM")), .EX_IPI = "", .COD_GEN = Left(TextoCampo(L("NCM")), 2),
                .COD_LST = "", .ALIQ_ICMS = ""})
            ' Contador0200 counts one per product, not counting 0205, 0206 or 0208.
            Contador0200 += 1
            ' 0205 appears only for products with a previous description. DT_INI comes from
            ' DT_ALT_DS (empty when null), and DT_FIM is always the period end.
            If TextoCampo(L("DS_PROD_ANT")) <> "" Then
                RegSped.R0205 = New Registros.Reg0205 With {.DESCR_ANT_ITEM = TextoCampo(L("DS_PROD_ANT")), .COD_ANT_ITEM = "",
                    .DT_INI = If(IsDBNull(L("DT_ALT_DS")), "", CDate(L("DT_ALT_DS")).ToString("ddMMyyyy")), .DT_FIM = DtFim.ToString("ddMMyyyy")}
            End If
            If TextoCampo(L("CD_ANP")) <> "" Then RegSped.R0206 = New Registros.Reg0206 With {.COD_COMB = TextoCampo(L("CD_ANP"))}
            ' 0208 needs CD_TAB_BEB; the group and brand are copied as stored, even when empty.
            If TextoCampo(L("CD_TAB_BEB")) <> "" Then
                RegSped.R0208 = New Registros.Reg0208 With {.COD_TAB = TextoCampo(L("CD_TAB_BEB")), .COD_GRU = TextoCampo(L("CD_GRU_BEB")), .MARCA_COM = TextoCampo(L("MARCA_BEB"))}
            End If
        Next
    End Sub

    ''' <summary>0450 from the complementary information of the period's exits (the record holds one).</summary>
    Public Sub Informacao_Complementar_0450(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date)
        Dim Ds As New DataSet
        ' Only information codes referenced by valid exits of the period are read, ordered by
        ' code.
        Dim Sql As String = "SELECT G.CD_INF_COMPL, G.TXT_INF_COMPL FROM GLB_INF_COMPL G WHERE G.CD_INF_COMPL IN (SELECT N.CD_INF_COMPL FROM EST_NF_SAI N" &
            " WHERE N.CD_EMP = 1 AND N.CD_FILIAL IN ( " & CodFil & ") AND N.STS_NF = 0 AND N.DT_EMI_NF BETWEEN @DtIni AND @DtFim) ORDER BY G.CD_INF_COMPL"
        If RetornaRegistro(Ds, Sql, ParametrosBloco0(DtIni, DtFim)) Then
            ' The first row is the lowest code; with codes 3 and 9 the record carries 3.
            RegSped.R0450 = New Registros.Reg0450 With {.COD_INF = Ds.Tables(0).Rows(0)("CD_INF_COMPL").ToString, .TXT = TextoCampo(Ds.Tables(0).Rows(0)("TXT_INF_COMPL"))}
        End If
    End Sub

    ''' <summary>
    ''' 0500 for the accounts linked to the active operations. With CodCtaReduzida the reduced code
    ''' (CD_DESP_REC) is the account code, and CodCta moves to it.
    ''' </summary>
    Public Sub PlanoCntContabeis(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date, ByVal Regime As Integer)
        Dim Ds As New DataSet
        ' An account is linked through the credit side of operations with STS_MOV = 0. DISTINCT
        ' stops an account linked to several operations from repeating, and DT_ALT <= @DtFim keeps
        ' accounts created after the period out.
        Dim Sql As String = "SELECT DISTINCT C.CD_DESP_REC, C.NR_CNT, C.NM_DESP_REC, C.DT_ALT, C.COD_NAT_CC, C.IND_CTA, C.NIVEL FROM GLB_DESP_REC C" &
            " INNER JOIN GLB_MOV_OP_CNT_CTB V ON V.CD_CTA_CRED = C.CD_DESP_REC INNER JOIN GLB_MOV_OP M ON M.CD_MOV_OP = V.CD_MOV_OP" &
            " WHERE M.STS_MOV = 0 AND C.DT_ALT <= @DtFim ORDER BY C.NR_CNT"
        If Not RetornaRegistro(Ds, Sql, ParametrosBloco0(DtIni, DtFim)) Then Exit Sub
        ' Cta keeps the account number as it was on entry, so the comparison below still matches
        ' after CodCta has been replaced.
        Dim Cta As String = CodCta
        For Each L As DataRow In Ds.Tables(0).Rows
            ' Example: NR_CNT "1.1.01" with CD_DESP_REC 15 and CodCtaReduzida set gives "15". If
            ' CodCta was "1.1.01", it becomes "15", and every A170, C170 and similar record built
            ' afterwards carries "15".
            Dim Codigo As String = If(CodCtaReduzida, L("CD_DESP_REC").ToString, TextoCampo(L("NR_CNT")))
            If TextoCampo(L("NR_CNT")) = Cta Then CodCta = Codigo
            RegSped.R0500.Add(New Registros.Reg0500 With {.DT_ALT = CDate(L("DT_ALT")).ToString("ddMMyyyy"), .COD_NAT_CC = TextoCampo(L("COD_NAT_CC")),
                .IND_CTA = TextoCampo(L("IND_CTA")), .NIVEL = TextoCampo(L("NIVEL")), .COD_CTA = Codigo, .NOME_CTA = TextoCampo(L("NM_DESP_REC")),
                .COD_CTA_REF = "", .CNPJ_EST = ""})
            ' Contador0500 counts one per account written.
            Contador0500 += 1
        Next
    End Sub

    ''' <summary>
    ''' 0900 (in a fresh RegSped, since the form writes it after the last branch's block 0): the
    ''' period's revenue of block A (service exits, TP_MOV 32) and block C (other exits and till
    ''' sales); none is marked as not received.
    ''' </summary>
    Public Sub GeraRegistro0900(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date)
        ' The new instance discards every record still held by the previous RegSped, so block 0
        ' must already have been written.
        RegSped = New Escrituracao_PisCofins_Digital
        Dim Ds As New DataSet
        ' Notas is shared by the two subqueries, which differ only in TP_MOV 32 versus any other
        ' TP_MOV, so each exit item lands in exactly one of A or C.
        Dim Notas As String = " FROM EST_NF_SAI N INNER JOIN EST_NF_SAI_IT I ON N.CD_EMP = I.CD_EMP AND N.CD_FILIAL = I.CD_FILIAL AND N.CD_NF = I.CD_NF" &
            " INNER JOIN GLB_MOV_OP M ON N.CD_NT_MOV = M.CD_MOV_OP WHERE N.CD_EMP = 1 AND N.CD_FILIAL IN ( " & CodFil & ") AND N.STS_NF = 0 AND N.DT_EMI_NF BETWEEN @DtIni AND @DtFim"
        ' The three scalar subqueries return a single row; each column is NULL when nothing
        ' matches. The till part has no till-type filter, so every valid till sale counts.
        Dim Sql As String = "SELECT (SELECT SUM(I.VLR_TOT_IT)" & Notas & " AND M.TP_MOV = 32) A," &
            " (SELECT SUM(I.VLR_TOT_IT)" & Notas & " AND M.TP_MOV <> 32) C," &
            " (SELECT SUM(I.VLR_TOT_IT) FROM PDV_VD V INNER JOIN PDV_VD_IT I ON V.CD_EMP = I.CD_EMP AND V.CD_FILIAL = I.CD_FILIAL AND V.CD_VD = I.CD_VD AND V.DT_VD = I.DT_VD" &
            " WHERE V.CD_EMP = 1 AND V.CD_FILIAL IN ( " & CodFil & ") AND V.ST_VD = 0 AND V.DT_VD BETWEEN @DtIni AND @DtFim) PDV"
        ' The result is not tested here; Receita below turns a missing table or a NULL into 0.
        RetornaRegistro(Ds, Sql, ParametrosBloco0(DtIni, DtFim))
        Dim Receita = Function(c As String) If(Ds.Tables.Count = 0 OrElse IsDBNull(Ds.Tables(0).Rows(0)(c)), 0D, CDec(Ds.Tables(0).Rows(0)(c)))
        ' Example: A 500, C 1200 and PDV 300 give block C 1500.00 and a period total of 2000.00.
        Dim RecA As Decimal = Receita("A"), RecC As Decimal = Receita("C") + Receita("PDV")
        RegSped.R0900 = New Registros.Reg0900 With {.REC_TOTAL_BLOCO_A = RecA.ToString("0.00"), .REC_NRB_BLOCO_A = "0,00",
            .REC_TOTAL_BLOCO_C = RecC.ToString("0.00"), .REC_NRB_BLOCO_C = "0,00", .REC_TOTAL_BLOCO_D = "0,00", .REC_NRB_BLOCO_D = "0,00",
            .REC_TOTAL_BLOCO_F = "0,00", .REC_NRB_BLOCO_F = "0,00", .REC_TOTAL_BLOCO_I = "0,00", .REC_NRB_BLOCO_I = "0,00",
            .REC_TOTAL_BLOCO_1 = "0,00", .REC_NRB_BLOCO_1 = "0,00", .REC_TOTAL_PERIODO = (RecA + RecC).ToString("0.00"), .REC_TOTAL_NRB_PERÍODO = "0,00"}
    End Sub

    ''' <summary>Block 9's opening and closing records: 9001 with movement, 9990 and 9999.</summary>
    Public Sub Finalizadoras()
        RegSped.R9001 = New Registros.Reg9001 With {.IND_MOV = "0"}
        RegSped.R9990 = New Registros.Reg9990
        RegSped.R9999 = New Registros.Reg9999
        ' Both counts start at zero; the writer raises them as it writes lines.
        ValorContador(0, 0)
    End Sub

    ''' <summary>
    ''' Seeds the line counts of 9990 and 9999 (the writer counts the lines it writes); after the
    ''' file is closed RegSped is Nothing and there is nothing to set.
    ''' </summary>
    Public Sub ValorContador(ByVal Inicio As Integer, ByVal Fim As Integer)
        ' RegSped is Nothing once the file is closed, and the call does nothing then.
        If RegSped Is Nothing Then Exit Sub
        ' Each record is tested on its own, so the sub can run before Finalizadoras has created
        ' them.
        If RegSped.R9990 IsNot Nothing Then RegSped.R9990.QTD_LIN_9 = Inicio.ToString
        If RegSped.R9999 IsNot Nothing Then RegSped.R9999.QTD_LIN = Fim.ToString
    End Sub
End Module
