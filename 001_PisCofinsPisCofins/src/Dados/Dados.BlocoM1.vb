Imports PisCofins.PisCofins.Registros

''' <summary>
''' Blocks M and 1: the period's PIS/COFINS credits (M100/M500), the contribution due (M200/M600),
''' the revenue not taxed (M400/M800) and the carried credit balances (1100/1500). The values are
''' summed from the same entry and exit documents that blocks C, D and F write.
''' </summary>
Partial Module Dados

    ''' <summary>Credits of the non-cumulative branches' entries with a credit CST, at AliqPis/AliqCofins.</summary>
    Public Sub RegistrosM100_M500(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date)
        ' Builds one M100 and one M500 per call, each holding one M105 or M505 line per nature and
        ' CST group that the query returns. The credit is worked out from the summed base, not
        ' from the items' own PIS and COFINS values. RegistroM200 and RegistroM600 later read
        ' these records from RegSped, so this method must run first. Otherwise no credit is
        ' deducted from the contribution due.
        Dim Rs As DataSet = Nothing
        ' The M100 is added only when RetornaRegistro reports success. If the table comes back
        ' with no rows, Total stays 0 and the M100 still carries a zero base and a zero credit.
        If RetornaRegistro(Rs, SqlBasesCreditoM1(CodFil, "PIS"), ParametrosPeriodo(DtIni, DtFim)) Then
            Dim Total As Decimal = 0
            ' The deducted part and the balance are left unset here. The lines after the loop fill
            ' them in, and RegistroM200 overwrites them.
            Dim M100 As New RegM100 With {.COD_CRED = "101", .IND_CRED_ORI = "0", .ALIQ_PIS = ValorSped(AliqPis, 4), .QUANT_BC_PIS = "", .ALIQ_PIS_QUANT = "",
                .VL_AJUS_ACRES = ValorSped(0), .VL_AJUS_REDUC = ValorSped(0), .VL_CRED_DIF = ValorSped(0), .IND_DESC_CRED = "0", .M105 = New List(Of RegM105)}
            For Each Linha As DataRow In Rs.Tables(0).Rows
                ' VL_BC_PIS_TOT, VL_BC_PIS_NC and VL_BC_PIS all take the same base. Every row
                ' comes from a non-cumulative branch, so VL_BC_PIS_CUM stays empty.
                Dim Base As Decimal = CDec(Linha("BASE"))
                Total += Base
                M100.M105.Add(New RegM105 With {.NAT_BC_CRED = Linha("NAT_BC_CRED").ToString, .CST_PIS = Linha("CST").ToString, .VL_BC_PIS_TOT = ValorSped(Base),
                    .VL_BC_PIS_CUM = "", .VL_BC_PIS_NC = ValorSped(Base), .VL_BC_PIS = ValorSped(Base), .QUANT_BC_PIS_TOT = "", .QUANT_BC_PIS = "", .DESC_CRED = ""})
            Next
            ' The rate is applied once to the whole base, not per M105 line. For example, Total
            ' 10000.00 at a rate of 1.65 gives 165.00. Decimal Math.Round rounds a midpoint to
            ' even, so 0.125 becomes 0.12.
            Dim Credito As Decimal = Math.Round(Total * CDec(AliqPis) / 100, 2)
            ' Available credit and balance both start at the full credit, with nothing deducted.
            ' This holds until RegistroM200 spends the credit against the non-cumulative
            ' contribution.
            M100.VL_BC_PIS = ValorSped(Total) : M100.VL_CRED = ValorSped(Credito) : M100.VL_CRED_DISP = ValorSped(Credito)
            M100.VL_CRED_DESC = ValorSped(0) : M100.SLD_CRED = ValorSped(Credito)
            RegSped.M100.Add(M100)
        End If

        ' Same steps as the PIS block above, reusing Rs for the COFINS query. A PIS failure does
        ' not stop the COFINS pass.
        If RetornaRegistro(Rs, SqlBasesCreditoM1(CodFil, "COFINS"), ParametrosPeriodo(DtIni, DtFim)) Then
            Dim Total As Decimal = 0
            Dim M500 As New RegM500 With {.COD_CRED = "101", .IND_CRED_ORI = "0", .ALIQ_COFINS = ValorSped(AliqCofins, 4), .QUANT_BC_COFINS = "", .ALIQ_COFINS_QUANT = "",
                .VL_AJUS_ACRES = ValorSped(0), .VL_AJUS_REDUC = ValorSped(0), .VL_CRED_DIFER = ValorSped(0), .IND_DESC_CRED = "0", .M505 = New List(Of RegM505)}
            For Each Linha As DataRow In Rs.Tables(0).Rows
                Dim Base As Decimal = CDec(Linha("BASE"))
                Total += Base
                M500.M505.Add(New RegM505 With {.NAT_BC_CRED = Linha("NAT_BC_CRED").ToString, .CST_COFINS = Linha("CST").ToString, .VL_BC_COFINS_TOT = ValorSped(Base),
                    .VL_BC_COFINS_CUM = "", .VL_BC_COFINS_NC = ValorSped(Base), .VL_BC_COFINS = ValorSped(Base), .QUANT_BC_COFINS_TOT = "", .QUANT_BC_COFINS = "", .DESC_CRED = ""})
            Next
            ' Same rounding as PIS, using AliqCofins. For example, a base of 10000.00 at a rate of
            ' 7.6 gives 760.00.
            Dim Credito As Decimal = Math.Round(Total * CDec(AliqCofins) / 100, 2)
            M500.VL_BC_COFINS = ValorSped(Total) : M500.VL_CRED = ValorSped(Credito) : M500.VL_CRED_DISP = ValorSped(Credito)
            M500.VL_CRED_DESC = ValorSped(0) : M500.SLD_CRED = ValorSped(Credito)
            RegSped.M500.Add(M500)
        End If
    End Sub

    ''' <summary>
    ''' M200 with its M205/M210: the PIS due on the period's taxed revenue (COD_CONT 01 for
    ''' non-cumulative branches, 51 for cumulative ones), less the M100 credits, which get their
    ''' deducted part and balance here. ContadorM200 counts M200 and its children, so the writer
    ''' writes the children only when there are some.
    ''' </summary>
    Public Sub RegistroM200(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date)
        ' All child lists start empty so later code and the writer can add to or count them. Only
        ' M205 and M210 get filled here; M220 and M620 stay empty.
        Dim M200 As New RegM200 With {.M205 = New List(Of RegM205), .M210 = New List(Of RegM210), .M220 = New List(Of RegM220), .M620 = New List(Of RegM620)}
        ' Index 0 adds up the non-cumulative contribution and index 1 the cumulative one, matching
        ' the Cumulativo index below.
        Dim Cont As Decimal() = {0, 0}
        Dim Rs As DataSet = Nothing
        If RetornaRegistro(Rs, SqlReceitaTributadaM1(CodFil, "PIS"), ParametrosPeriodo(DtIni, DtFim)) Then
            For Each Linha As DataRow In Rs.Tables(0).Rows
                ' A REGIME of 1 goes to index 1 (cumulative). Any other value, including the 0
                ' that ISNULL supplies, goes to index 0.
                Dim Cumulativo As Integer = IIf(CInt(Linha("REGIME")) = 1, 1, 0)
                Dim Base As Decimal = CDec(Linha("BASE"))
                ' Rounding is done per regime row before the values are added up. VL_CONT_APUR on
                ' each M210 is therefore exactly what Cont holds for that regime.
                Dim Valor As Decimal = Math.Round(Base * CDec(AliqPis) / 100, 2)
                Cont(Cumulativo) += Valor
                M200.M210.Add(New RegM210 With {.COD_CONT = IIf(Cumulativo = 1, "51", "01"), .VL_REC_BRT = ValorSped(CDec(Linha("RECEITA"))), .VL_BC_CONT = ValorSped(Base),
                    .VL_AJUS_ACRES_BC_PIS = ValorSped(0), .VL_AJUS_REDUC_BC_PIS = ValorSped(0), .VL_BC_CONT_AJUS = ValorSped(Base), .ALIQ_PIS = ValorSped(AliqPis, 4),
                    .QUANT_BC_PIS = "", .ALIQ_PIS_QUANT = "", .VL_CONT_APUR = ValorSped(Valor), .VL_AJUS_ACRES = ValorSped(0), .VL_AJUS_REDUC = ValorSped(0),
                    .VL_CONT_DIFER = ValorSped(0), .VL_CONT_DIFER_ANT = ValorSped(0), .VL_CONT_PER = ValorSped(Valor)})
            Next
        End If

        Dim Desconto As Decimal = 0
        For Each M100 As RegM100 In RegSped.M100
            ' M100 credits are spent in list order against the non-cumulative amount still owed.
            ' For example, credits of 165.00 against a Cont(0) of 100.00 give Parte 100.00, a
            ' balance of 65.00 and a Desconto of 100.00. When Cont(0) is 0, nothing is deducted
            ' and the whole credit stays as the balance. VL_CRED_DISP is read back with
            ' CulturaSped, so it has to parse in the same culture that ValorSped wrote it in.
            Dim Parte As Decimal = Math.Min(Decimal.Parse(M100.VL_CRED_DISP, CulturaSped), Cont(0) - Desconto)
            M100.VL_CRED_DESC = ValorSped(Parte)
            M100.SLD_CRED = ValorSped(Decimal.Parse(M100.VL_CRED_DISP, CulturaSped) - Parte)
            Desconto += Parte
        Next
        With M200
            ' Credits reduce only the non-cumulative part. The cumulative contribution is due in
            ' full. The total payable is (Cont(0) - Desconto) + Cont(1), for example 0.00 + 40.00
            ' = 40.00 with the figures above.
            .VL_TOT_CONT_NC_PER = ValorSped(Cont(0)) : .VL_TOT_CRED_DESC = ValorSped(Desconto) : .VL_TOT_CRED_DESC_ANT = ValorSped(0)
            .VL_TOT_CONT_NC_DEV = ValorSped(Cont(0) - Desconto) : .VL_RET_NC = ValorSped(0) : .VL_OUT_DED_NC = ValorSped(0)
            .VL_CONT_NC_REC = ValorSped(Cont(0) - Desconto) : .VL_TOT_CONT_CUM_PER = ValorSped(Cont(1)) : .VL_RET_CUM = ValorSped(0)
            .VL_OUT_DED_CUM = ValorSped(0) : .VL_CONT_CUM_REC = ValorSped(Cont(1)) : .VL_TOT_CONT_REC = ValorSped(Cont(0) - Desconto + Cont(1))
        End With
        ' Codes of revenue of the amount to pay: 6912 non-cumulative, 8109 cumulative.
        If Cont(0) - Desconto > 0 Then M200.M205.Add(New RegM205 With {.NUM_CAMPO = "08", .COD_REC = "691201", .VL_DEBITO = ValorSped(Cont(0) - Desconto)})
        ' Each M205 is written only when its amount is positive. Fully offset or cumulative-free
        ' periods therefore produce no M205 lines.
        If Cont(1) > 0 Then M200.M205.Add(New RegM205 With {.NUM_CAMPO = "12", .COD_REC = "810902", .VL_DEBITO = ValorSped(Cont(1))})
        RegSped.M200.Add(M200)
        ' Adds up across calls: 1 for the M200 itself, plus one per M205 and one per M210. With
        ' one regime row and one positive amount, that adds 3.
        ContadorM200 += 1 + M200.M205.Count + M200.M210.Count
    End Sub

    ''' <summary>M600 with its M605/M610: the COFINS due, mirror of RegistroM200 over the M500 credits.</summary>
    Public Sub RegistroM600(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date)
        ' Mirrors RegistroM200 step by step, using AliqCofins, RegSped.M500 and M605/M610 in place
        ' of the PIS parts.
        Dim M600 As New RegM600 With {.M605 = New List(Of RegM605), .M610 = New List(Of RegM610), .M620 = New List(Of RegM620)}
        Dim Cont As Decimal() = {0, 0}
        Dim Rs As DataSet = Nothing
        If RetornaRegistro(Rs, SqlReceitaTributadaM1(CodFil, "COFINS"), ParametrosPeriodo(DtIni, DtFim)) Then
            For Each Linha As DataRow In Rs.Tables(0).Rows
                Dim Cumulativo As Integer = IIf(CInt(Linha("REGIME")) = 1, 1, 0)
                Dim Base As Decimal = CDec(Linha("BASE"))
                Dim Valor As Decimal = Math.Round(Base * CDec(AliqCofins) / 100, 2)
                Cont(Cumulativo) += Valor
                M600.M610.Add(New RegM610 With {.COD_CONT = IIf(Cumulativo = 1, "51", "01"), .VL_REC_BRT = ValorSped(CDec(Linha("RECEITA"))), .VL_BC_CONT = ValorSped(Base),
                    .VL_AJUS_ACRES_BC_PIS = ValorSped(0), .VL_AJUS_REDUC_BC_PIS = ValorSped(0), .VL_BC_CONT_AJUS = ValorSped(Base), .ALIQ_COFINS = ValorSped(AliqCofins, 4),
                    .QUANT_BC_COFINS = "", .ALIQ_COFINS_QUANT = "", .VL_CONT_APUR = ValorSped(Valor), .VL_AJUS_ACRES = ValorSped(0), .VL_AJUS_REDUC = ValorSped(0),
                    .VL_CONT_DIFER = ValorSped(0), .VL_CONT_DIFER_ANT = ValorSped(0), .VL_CONT_PER = ValorSped(Valor)})
            Next
        End If

        Dim Desconto As Decimal = 0
        For Each M500 As RegM500 In RegSped.M500
            ' Same spending rule as for M100. Each M500 gets its deducted part and its balance,
            ' and the running Desconto is capped at the non-cumulative COFINS amount.
            Dim Parte As Decimal = Math.Min(Decimal.Parse(M500.VL_CRED_DISP, CulturaSped), Cont(0) - Desconto)
            M500.VL_CRED_DESC = ValorSped(Parte)
            M500.SLD_CRED = ValorSped(Decimal.Parse(M500.VL_CRED_DISP, CulturaSped) - Parte)
            Desconto += Parte
        Next
        With M600
            .VL_TOT_CONT_NC_PER = ValorSped(Cont(0)) : .VL_TOT_CRED_DESC = ValorSped(Desconto) : .VL_TOT_CRED_DESC_ANT = ValorSped(0)
            .VL_TOT_CONT_NC_DEV = ValorSped(Cont(0) - Desconto) : .VL_RET_NC = ValorSped(0) : .VL_OUT_DED_NC = ValorSped(0)
            .VL_CONT_NC_REC = ValorSped(Cont(0) - Desconto) : .VL_TOT_CONT_CUM_PER = ValorSped(Cont(1)) : .VL_RET_CUM = ValorSped(0)
            .VL_OUT_DED_CUM = ValorSped(0) : .VL_CONT_CUM_REC = ValorSped(Cont(1)) : .VL_TOT_CONT_REC = ValorSped(Cont(0) - Desconto + Cont(1))
        End With
        ' Codes of revenue of the amount to pay: 5856 non-cumulative, 2172 cumulative.
        If Cont(0) - Desconto > 0 Then M600.M605.Add(New RegM605 With {.NUM_CAMPO = "08", .COD_REC = "585601", .VL_DEBITO = ValorSped(Cont(0) - Desconto)})
        ' As with PIS, each M605 is written only for a positive amount. This method updates no
        ' counter.
        If Cont(1) > 0 Then M600.M605.Add(New RegM605 With {.NUM_CAMPO = "12", .COD_REC = "217201", .VL_DEBITO = ValorSped(Cont(1))})
        RegSped.M600.Add(M600)
    End Sub

    ''' <summary>M400/M410: PIS revenue not taxed (CST 04 to 09), from the exits and from CTB_PIS_COFINS_M400_M800.</summary>
    Public Sub RegistroM400(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date)
        Dim Rs As DataSet = Nothing
        ' If the query fails, nothing is written, and any earlier M400 records in RegSped are left
        ' as they are.
        If Not RetornaRegistro(Rs, SqlReceitaNaoTributadaM1(CodFil, "PIS"), ParametrosReceitaM1(DtIni, DtFim)) Then Exit Sub
        Dim M400 As RegM400 = Nothing
        For Each Linha As DataRow In Rs.Tables(0).Rows
            ' A new M400 is started each time the CST changes. This relies on the query's ORDER BY
            ' CST to give one M400 per CST; unsorted rows would split a CST into several records.
            If M400 Is Nothing OrElse M400.CST_PIS <> Linha("CST").ToString Then
                M400 = New RegM400 With {.CST_PIS = Linha("CST").ToString, .VL_TOT_REC = ValorSped(0), .COD_CTA = CodCta, .DESC_COMPL = "", .M410 = New List(Of RegM410)}
                RegSped.M400.Add(M400)
            End If
            ' The running total is kept as text, so it is parsed back with CulturaSped and
            ' reformatted on each row. For example, 100.00 followed by 50.50 becomes 150.50.
            M400.VL_TOT_REC = ValorSped(Decimal.Parse(M400.VL_TOT_REC, CulturaSped) + CDec(Linha("VALOR")))
            ' One M410 per CST and NAT_REC pair, because the query groups on both. The M410 values
            ' therefore add up to the parent's VL_TOT_REC.
            M400.M410.Add(New RegM410 With {.NAT_REC = Linha("NAT_REC").ToString, .VL_REC = ValorSped(CDec(Linha("VALOR"))), .COD_CTA = CodCta, .DESC_COMPL = ""})
        Next
    End Sub

    ''' <summary>M800/M810: the COFINS mirror of RegistroM400.</summary>
    Public Sub RegistroM800(ByVal CodFil As String, ByVal DtIni As Date, ByVal DtFim As Date)
        Dim Rs As DataSet = Nothing
        If Not RetornaRegistro(Rs, SqlReceitaNaoTributadaM1(CodFil, "COFINS"), ParametrosReceitaM1(DtIni, DtFim)) Then Exit Sub
        Dim M800 As RegM800 = Nothing
        For Each Linha As DataRow In Rs.Tables(0).Rows
            ' Same grouping-by-run as M400, using CST_COFINS.
            If M800 Is Nothing OrElse M800.CST_COFINS <> Linha("CST").ToString Then
                M800 = New RegM800 With {.CST_COFINS = Linha("CST").ToString, .VL_TOT_REC = ValorSped(0), .COD_CTA = CodCta, .DESC_COMPL = "", .M810 = New List(Of RegM810)}
                RegSped.M800.Add(M800)
            End If
            M800.VL_TOT_REC = ValorSped(Decimal.Parse(M800.VL_TOT_REC, CulturaSped) + CDec(Linha("VALOR")))
            M800.M810.Add(New RegM810 With {.NAT_REC = Linha("NAT_REC").ToString, .VL_REC = ValorSped(CDec(Linha("VALOR"))), .COD_CTA = CodCta, .DESC_COMPL = ""})
        Next
    End Sub

    ''' <summary>1100: the group's PIS credits of earlier periods that still have a balance in the period.</summary>
    Public Sub Registro1100(ByVal GrupoEcon As Integer, ByVal DtIni As Date, ByVal DtFim As Date)
        Dim Rs As DataSet = Nothing
        ' The balances are looked up for the start month and year of the period (see
        ' ParametrosSaldoCredM1).
        If Not RetornaRegistro(Rs, SqlSaldoCredM1("PIS"), ParametrosSaldoCredM1(GrupoEcon, DtIni)) Then Exit Sub
        For Each Linha As DataRow In Rs.Tables(0).Rows
            Dim Apurado As Decimal = CDec(Linha("CREDITO")), Saldo As Decimal = CDec(Linha("SALDO"))
            ' The part used in earlier periods is what was found minus what remains. For example,
            ' CREDITO 500.00 and SALDO 120.00 give 380.00. Nothing is used in this period, so both
            ' the available balance and the final balance equal Saldo.
            RegSped.R1100.Add(New Reg1100 With {.PER_APU_CRED = PeriodoM1(Linha), .ORIG_CRED = "01", .CNPJ_SUC = "", .COD_CRED = Linha("COD_CRED").ToString,
                .VL_CRED_APU = ValorSped(Apurado), .VL_CRED_EXT_APU = ValorSped(0), .VL_TOT_CRED_APU = ValorSped(Apurado), .VL_CRED_DESC_PA_ANT = ValorSped(Apurado - Saldo),
                .VL_CRED_PER_PA_ANT = ValorSped(0), .VL_CRED_DCOMP_PA_ANT = ValorSped(0), .SD_CRED_DISP_EFD = ValorSped(Saldo), .VL_CRED_DESC_EFD = ValorSped(0),
                .VL_CRED_PER_EFD = ValorSped(0), .VL_CRED_DCOMP_EFD = ValorSped(0), .VL_CRED_TRANS = ValorSped(0), .VL_CRED_OUT = ValorSped(0), .SLD_CRED_FIM = ValorSped(Saldo)})
            ' Counts one per 1100 record, across calls.
            Contador1100 += 1
        Next
    End Sub

    ''' <summary>1500: the COFINS mirror of Registro1100.</summary>
    Public Sub Registro1500(ByVal GrupoEcon As Integer, ByVal DtIni As Date, ByVal DtFim As Date)
        Dim Rs As DataSet = Nothing
        If Not RetornaRegistro(Rs, SqlSaldoCredM1("COFINS"), ParametrosSaldoCredM1(GrupoEcon, DtIni)) Then Exit Sub
        For Each Linha As DataRow In Rs.Tables(0).Rows
            Dim Apurado As Decimal = CDec(Linha("CREDITO")), Saldo As Decimal = CDec(Linha("SALDO"))
            RegSped.R1500.Add(New Reg1500 With {.PER_APU_CRED = PeriodoM1(Linha), .ORIG_CRED = "01", .CNPJ_SUC = "", .COD_CRED = Linha("COD_CRED").ToString,
                .VL_CRED_APU = ValorSped(Apurado), .VL_CRED_EXT_APU = ValorSped(0), .VL_TOT_CRED_APU = ValorSped(Apurado), .VL_CRED_DESC_PA_ANT = ValorSped(Apurado - Saldo),
                .VL_CRED_PER_PA_ANT = ValorSped(0), .VL_CRED_DCOMP_PA_ANT = ValorSped(0), .SD_CRED_DISP_EFD = ValorSped(Saldo), .VL_CRED_DESC_EFD = ValorSped(0),
                .VL_CRED_PER_EFD = ValorSped(0), .VL_CRED_DCOMP_EFD = ValorSped(0), .VL_CRED_TRANS = ValorSped(0), .VL_CRED_OUT = ValorSped(0), .SLD_CRED_FIM = ValorSped(Saldo)})
            Contador1500 += 1
        Next
    End Sub

    ' Credit bases of the non-cumulative branches by nature of the base and CST (50 to 66): the
    ' entry items (blocks C and D) and the F100 acquisitions and F120 depreciations (block F).
    ' Tributo is PIS or COFINS, the suffix of the columns.
    Private Function SqlBasesCreditoM1(ByVal CodFil As String, ByVal Tributo As String) As String
        ' The outer query sums the three sources by nature and CST. The unioned columns take their
        ' names from the first select (NAT_BC_CRED, CST, BASE).
        Dim Sql As String = " SELECT NAT_BC_CRED, CST, SUM(BASE) AS BASE FROM ("
        ' An item with no nature of base falls into '01'.
        Sql &= " SELECT ISNULL(I.NAT_BC_CRED,'01') AS NAT_BC_CRED, I.CST_" & Tributo & " AS CST, I.VLR_BASE_" & Tributo & " AS BASE"
        Sql &= " FROM EST_NF_ENT N INNER JOIN EST_NF_ENT_IT I ON I.CD_EMP = N.CD_EMP AND I.CD_FILIAL = N.CD_FILIAL AND I.CD_NF = N.CD_NF"
        Sql &= " INNER JOIN PRC_FILIAL P ON P.CD_EMP = N.CD_EMP AND P.CD_FILIAL = N.CD_FILIAL"
        Sql &= " INNER JOIN GLB_MOV_OP M ON M.CD_MOV_OP = N.CD_NT_MOV"
        Sql &= " WHERE N.CD_EMP = 1 AND N.CD_FILIAL IN ( " & CodFil & ") AND N.DT_ENT BETWEEN @DtIni AND @DtFim"
        ' Only branches whose regime is 0 (or null) and whose movement is not flagged to skip SPED
        ' count. Items with a zero or negative base are dropped early.
        Sql &= " AND ISNULL(P.TP_REGIME_APURAC_PIS_COFINS,0) = 0 AND M.FLAG_NAO_GERAR_ARQ_SPED = 0 AND I.VLR_BASE_" & Tributo & " > 0"
        Sql &= " UNION ALL"
        Sql &= " SELECT F.NAT_BC_CRED, F.CST_" & Tributo & ", F.VL_BC_" & Tributo & " FROM CTB_EFD_F100 F"
        Sql &= " INNER JOIN PRC_FILIAL P ON P.CD_EMP = F.CD_EMP AND P.CD_FILIAL = F.CD_FILIAL"
        Sql &= " WHERE F.CD_EMP = 1 AND F.CD_FILIAL IN ( " & CodFil & ") AND F.DT_OPER BETWEEN @DtIni AND @DtFim"
        ' Only F100 rows with IND_OPER '0' give credit here. The other F100 rows count as revenue
        ' in SqlReceitasM1.
        Sql &= " AND ISNULL(P.TP_REGIME_APURAC_PIS_COFINS,0) = 0 AND F.IND_OPER = '0'"
        Sql &= " UNION ALL"
        Sql &= " SELECT F.NAT_BC_CRED, F.CST_" & Tributo & ", F.VL_BC_" & Tributo & " FROM CTB_EFD_F120 F"
        Sql &= " INNER JOIN PRC_FILIAL P ON P.CD_EMP = F.CD_EMP AND P.CD_FILIAL = F.CD_FILIAL"
        Sql &= " WHERE F.CD_EMP = 1 AND F.CD_FILIAL IN ( " & CodFil & ") AND F.DT_OPER BETWEEN @DtIni AND @DtFim"
        Sql &= " AND ISNULL(P.TP_REGIME_APURAC_PIS_COFINS,0) = 0"
        ' CST is compared as text, which keeps '50' to '66' in order for two-character codes. BASE
        ' > 0 also filters the block F rows, which have no earlier base filter.
        Sql &= " ) R WHERE CST BETWEEN '50' AND '66' AND BASE > 0 GROUP BY NAT_BC_CRED, CST ORDER BY NAT_BC_CRED, CST"
        Return Sql
    End Function

    ' Revenue of the period's exit invoices, till sales and F100 revenue rows (blocks C and F),
    ' with the branch's regime, the CST, the nature of revenue of the product, the revenue and its base.
    Private Function SqlReceitasM1(ByVal CodFil As String, ByVal Tributo As String) As String
        ' A branch with no regime set counts as 0, and a product with no nature of revenue gets
        ' '999'.
        Dim Sql As String = " SELECT ISNULL(P.TP_REGIME_APURAC_PIS_COFINS,0) AS REGIME, I.CST_" & Tributo & " AS CST, ISNULL(PR.NAT_REC,'999') AS NAT_REC,"
        Sql &= " I.VLR_TOT_IT AS RECEITA, I.VLR_BASE_" & Tributo & " AS BASE"
        Sql &= " FROM EST_NF_SAI N INNER JOIN EST_NF_SAI_IT I ON I.CD_EMP = N.CD_EMP AND I.CD_FILIAL = N.CD_FILIAL AND I.CD_NF = N.CD_NF"
        Sql &= " INNER JOIN PRC_FILIAL P ON P.CD_EMP = N.CD_EMP AND P.CD_FILIAL = N.CD_FILIAL"
        Sql &= " INNER JOIN GLB_MOV_OP M ON M.CD_MOV_OP = N.CD_NT_MOV LEFT JOIN EST_PRODUTO PR ON PR.CD_PROD = I.CD_PROD"
        Sql &= " WHERE N.CD_EMP = 1 AND N.CD_FILIAL IN ( " & CodFil & ") AND N.DT_EMI_NF BETWEEN @DtIni AND @DtFim"
        ' Only exits with STS_NF 0 whose movement is not flagged to skip SPED count.
        Sql &= " AND N.STS_NF = 0 AND M.FLAG_NAO_GERAR_ARQ_SPED = 0"
        Sql &= " UNION ALL"
        ' Till sales have no movement join, so every sale in the period for the branches counts,
        ' whatever its movement.
        Sql &= " SELECT ISNULL(P.TP_REGIME_APURAC_PIS_COFINS,0), V.CST_" & Tributo & ", ISNULL(PR.NAT_REC,'999'), V.VLR_TOT_IT, V.VLR_BASE_" & Tributo
        Sql &= " FROM V_PDV_VD_IT V INNER JOIN PRC_FILIAL P ON P.CD_EMP = V.CD_EMP AND P.CD_FILIAL = V.CD_FILIAL"
        Sql &= " LEFT JOIN EST_PRODUTO PR ON PR.CD_PROD = V.CD_PROD"
        Sql &= " WHERE V.CD_EMP = 1 AND V.CD_FILIAL IN ( " & CodFil & ") AND V.DT_VD BETWEEN @DtIni AND @DtFim"
        Sql &= " UNION ALL"
        ' F100 revenue rows use VL_OPER as revenue and always have NAT_REC '999'.
        Sql &= " SELECT ISNULL(P.TP_REGIME_APURAC_PIS_COFINS,0), F.CST_" & Tributo & ", '999', F.VL_OPER, F.VL_BC_" & Tributo & " FROM CTB_EFD_F100 F"
        Sql &= " INNER JOIN PRC_FILIAL P ON P.CD_EMP = F.CD_EMP AND P.CD_FILIAL = F.CD_FILIAL"
        Sql &= " WHERE F.CD_EMP = 1 AND F.CD_FILIAL IN ( " & CodFil & ") AND F.DT_OPER BETWEEN @DtIni AND @DtFim AND F.IND_OPER <> '0'"
        Return Sql
    End Function

    ' Taxed revenue (CST 01/02) by the branch's regime.
    Private Function SqlReceitaTributadaM1(ByVal CodFil As String, ByVal Tributo As String) As String
        ' Null revenue and base count as 0. Grouping on REGIME gives one row per regime value,
        ' with regime 0 first.
        Return " SELECT REGIME, SUM(ISNULL(RECEITA,0)) AS RECEITA, SUM(ISNULL(BASE,0)) AS BASE FROM (" & SqlReceitasM1(CodFil, Tributo) & ") R" &
            " WHERE CST IN ('01','02') GROUP BY REGIME ORDER BY REGIME"
    End Function

    ' Revenue not taxed (CST 04 to 09) by CST and nature of revenue: the documents' and the
    ' month's rows of CTB_PIS_COFINS_M400_M800.
    Private Function SqlReceitaNaoTributadaM1(ByVal CodFil As String, ByVal Tributo As String) As String
        ' The documents' revenue and the manual table's rows are summed together. A CST and
        ' NAT_REC pair found in both sources comes out as a single row.
        Dim Sql As String = " SELECT CST, NAT_REC, SUM(ISNULL(RECEITA,0)) AS VALOR FROM ("
        Sql &= " SELECT CST, NAT_REC, RECEITA FROM (" & SqlReceitasM1(CodFil, Tributo) & ") D"
        Sql &= " UNION ALL"
        Sql &= " SELECT CST_" & Tributo & ", NAT_REC, VLR_REC FROM CTB_PIS_COFINS_M400_M800"
        ' The manual rows are picked by @ANO and @MES, not by the period dates, so
        ' ParametrosReceitaM1 must supply both.
        Sql &= " WHERE CD_EMP = 1 AND CD_FILIAL IN ( " & CodFil & ") AND ANO_APURAC = @ANO AND MES_APURAC = @MES"
        Sql &= " ) R WHERE CST BETWEEN '04' AND '09' GROUP BY CST, NAT_REC ORDER BY CST, NAT_REC"
        Return Sql
    End Function

    ' Credit balances of the group carried into the period, one row per origin period and credit code.
    Private Function SqlSaldoCredM1(ByVal Tributo As String) As String
        ' Several rows with the same origin period and code are summed into one. The order is by
        ' year, then month, so the records come out in date order.
        Dim Sql As String = " SELECT MES_ORIGEM, ANO_ORIGEM, COD_CRED, SUM(VLR_CREDITO_" & Tributo & ") AS CREDITO, SUM(SALDO_CREDITO_" & Tributo & ") AS SALDO"
        Sql &= " FROM CTB_APURA_PIS_COFINS_SALDO_CRED"
        ' @MES and @ANO here are the period being reported (its start). The credit's own origin is
        ' in MES_ORIGEM and ANO_ORIGEM.
        Sql &= " WHERE CD_EMP = 1 AND CD_GRP_ECON = @GRP AND MES_APURAC = @MES AND ANO_APURAC = @ANO AND SALDO_CREDITO_" & Tributo & " > 0"
        Sql &= " GROUP BY ANO_ORIGEM, MES_ORIGEM, COD_CRED ORDER BY ANO_ORIGEM, MES_ORIGEM, COD_CRED"
        Return Sql
    End Function

    ' The period's dates and, for CTB_PIS_COFINS_M400_M800, its year and month as the form's M001
    ' query takes them (year of the start, month of the end).
    Private Function ParametrosReceitaM1(ByVal DtIni As Date, ByVal DtFim As Date) As List(Of Parametros)
        ' Starts from the @DtIni and @DtFim parameters that SqlReceitasM1 needs, then adds the two
        ' the manual table uses. For example, a period starting in December and ending in January
        ' takes December's year and January's month.
        Dim Lista As List(Of Parametros) = ParametrosPeriodo(DtIni, DtFim)
        Lista.Add(New Parametros With {.Campo = "@ANO", .ValorCampo = DtIni.Year, .TipoCampos = TipoCampos.NumeroInt})
        Lista.Add(New Parametros With {.Campo = "@MES", .ValorCampo = DtFim.Month, .TipoCampos = TipoCampos.NumeroInt})
        Return Lista
    End Function

    ''' <summary>
    ''' Supplies only the group, month and year, with no date range, because SqlSaldoCredM1 looks up
    ''' a single month.
    ''' </summary>
    Private Function ParametrosSaldoCredM1(ByVal GrupoEcon As Integer, ByVal DtIni As Date) As List(Of Parametros)
        Return New List(Of Parametros) From {
            New Parametros With {.Campo = "@GRP", .ValorCampo = GrupoEcon, .TipoCampos = TipoCampos.NumeroInt},
            New Parametros With {.Campo = "@MES", .ValorCampo = DtIni.Month, .TipoCampos = TipoCampos.NumeroInt},
            New Parametros With {.Campo = "@ANO", .ValorCampo = DtIni.Year, .TipoCampos = TipoCampos.NumeroInt}}
    End Function

    ' Period of origin of a carried credit, MMYYYY.
    Private Function PeriodoM1(ByVal Linha As DataRow) As String
        ' The month is padded to two digits and the year to four. For example, month 3 gives "03"
        ' followed by the four-digit year.
        Return CInt(Linha("MES_ORIGEM")).ToString("00") & CInt(Linha("ANO_ORIGEM")).ToString("0000")
    End Function
End Module
