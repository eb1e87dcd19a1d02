' Windows form that gathers a period, an economic group, branches and options, then writes a SPED
' Contribuições (PIS/COFINS) text file in block order 0, A, C, D, F, M, 1, 9. CMD_GERAR_Click
' drives the run: it validates input, stops if a cash-register summary is missing, then opens the
' file. For blocks A, D and F a query decides whether there is movement. With movement the code
' writes an IND_MOV 0 opening, fills RegSped branch by branch for the Sped writer, then adds a 990
' closing record. Without movement it writes IND_MOV 1 and a line count of 2. The file closes
' after block 9.
Imports PisCofins.PisCofins
Imports System.Net.Mail

Namespace Global.PisCofins
''' <summary>
''' CMD_GERAR_Click reads the controls of this form directly throughout generation, so the form is
''' disabled while a run is in progress to stop the choices changing mid-run.
''' </summary>
Public Class FRM_PISCOFINS

    ''' <summary>
    ''' One SpedPisCofins writer lives as long as the form. Every block of a run is written through
    ''' it, between Sped.Clear at the start of CMD_GERAR_Click and arquivo.Close at the end.
    ''' </summary>
    Dim Sped As New SpedPisCofins
    ''' <summary>
    ''' Passes each key press, together with the focused control, to EnterP. For keys typed inside
    ''' child controls, a form-level KeyPress only fires when the form's KeyPreview is on.
    ''' </summary>
    Private Sub FRM_PISCOFINS_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        EnterP(Me.ActiveControl, e, True)
    End Sub

    ''' <summary>
    ''' The form hides, blocks the UI thread for five seconds, then shows again before any data
    ''' work. If the connection fails, End stops the whole application, so nothing below runs
    ''' without Cn open. Limpar then fills the group list and the default rates.
    ''' </summary>
    Private Sub Frm_PisCofins_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Hide()                           '' Fechando Frm
        System.Threading.Thread.Sleep(5000) ''* Tempo que Frm_Controle fica Aberto em MilliSeg.
        System.Threading.Thread.EndCriticalRegion()
        Me.Show()                           '' Abrindo Frm 
        If AbreConexaoNew(Cn) = False Then
            End
        End If
        Call Limpar()
        MSK_DT_INI.ValidatingType = GetType(System.DateTime)
        MSK_DT_FIM.ValidatingType = GetType(System.DateTime)
        ' Defaults the period to the current month: the first day here, and the last day from
        ' DaysInMonth on the next line. For example, a 30-day month gives "30/" followed by
        ' MM/yyyy.
        MSK_DT_INI.Text = "01/" + Date.Today.ToString("MM/yyyy")
        MSK_DT_FIM.Text = (Date.DaysInMonth(Today.Year, Today.Month)).ToString("00") + "/" + Date.Today.ToString("MM/yyyy")
        ' CBO_TP_ESCRT at index 0 keeps the receipt box disabled, and Validadados skips the
        ' receipt check for that index.
        CBO_TP_ESCRT.SelectedIndex = 0
        CBO_ATIV.SelectedIndex = 2
        CBO_NAT_PES.SelectedIndex = 0
        CBO_APROP_CRED.SelectedIndex = 0
        CBO_TP_CONTRIB.SelectedIndex = 0
        BarraStatus()
    End Sub

    ''' <summary>
    ''' Reloads the economic-group list and resets AliqPis and AliqCofins from GLB_IMPOSTOS tax
    ''' types 1 and 2. An empty lookup leaves the previous rate as it was, whereas
    ''' CarregaListaFilial falls back to 0.
    ''' </summary>
    Sub Limpar()
        Dim VlrConTemp As String = ""
        Call CarregaListaGrp()
        VlrConTemp = ValorcampoTabela("GLB_IMPOSTOS", " PERC_IMP ", "TIPO_IMPOSTO = 1")
        If VlrConTemp <> "" Then
            AliqPis = CDbl(VlrConTemp)
        End If
        VlrConTemp = ValorcampoTabela("GLB_IMPOSTOS", " PERC_IMP ", "TIPO_IMPOSTO = 2")
        If VlrConTemp <> "" Then
            AliqCofins = CDbl(VlrConTemp)
        End If
    End Sub

    ''' <summary>
    ''' Appends two labels to the status strip: the database name in upper case, then a blank
    ''' spacer. Each call appends again, so it runs only from Load.
    ''' </summary>
    Private Sub BarraStatus()
        Dim Item As New ToolStripLabel
        Item.Text = "Banco Dados : " + Nomebanco.ToUpper
        StatusStrip1.Items.Add(Item)
        Item = New ToolStripLabel()
        Item.Text = "           "
        StatusStrip1.Items.Add(Item)
    End Sub

    ''' <summary>
    ''' Fills LST_GRP_ECON with active groups (STS_GRP_ECON = 0), showing the name and keeping the
    ''' code as the value. Criterio is shared and is overwritten here.
    ''' </summary>
    Private Sub CarregaListaGrp()
        Dim tabela As String = "PRC_GRP_ECON "
        Criterio = "PRC_GRP_ECON.STS_GRP_ECON = 0"
        CarregaLista(LST_GRP_ECON, tabela, "NM_GRP_ECON", "CD_GRP_ECON", Criterio, "CD_GRP_ECON", True, False)
    End Sub

    Private Sub CarregaListaFilial(ByVal Cd_Grp_Econ As String)
        Dim Aliquota As String = ""
        Dim tabela As String = "PRC_FILIAL, PRC_GRP_ECON_PRC_FILIAL"
        Criterio = "PRC_FILIAL.CD_EMP = PRC_GRP_ECON_PRC_FILIAL.CD_EMP "
        Criterio &= " And PRC_FILIAL.CD_FILIAL = PRC_GRP_ECON_PRC_FILIAL.CD_FILIAL "
        Criterio &= " And PRC_GRP_ECON_PRC_FILIAL.CD_GRP_ECON in( " & Cd_Grp_Econ & ")"
        Criterio &= " And PRC_FILIAL.STS_FILIAL = 0 "
        CarregaLista(LST_FILIAIS, tabela, "NM_FILIAL_LISTA", "PRC_FILIAL.CD_FILIAL", Criterio, " PRC_FILIAL.ORDEM_LST_FILIAL", True, False)
        GrupoEconomico = CInt(Cd_Grp_Econ)
        Dim AtividadeFilial As Integer = 0
        ' Reads the branch regime, with null read as 0 and Val turning empty text into 0. Only the
        ' value 1 selects tax types 32/33 and the "Cumulativo" labels. Any other value, such as 0
        ' or 2, falls through to types 1/2 and the "Não Cumulativo" labels.
        AtividadeFilial = CInt(Val(ValorcampoTabela(tabela, " ISNULL(TP_REGIME_APURAC_PIS_COFINS,0) TP_REGIME_APURAC_PIS_COFINS ", Criterio)))
        LBL_ALIQ_PIS.Text = "" : LBL_ALIQ_COFINS.Text = ""
        If AtividadeFilial = 1 Then
            Aliquota = ValorcampoTabela("GLB_IMPOSTOS", " PERC_IMP ", "TIPO_IMPOSTO = 32")
            ' A missing rate becomes 0 here, so the label then reads "0.00".
            AliqPis = CDbl(IIf(Aliquota = "", 0, Aliquota))
            Aliquota = ValorcampoTabela("GLB_IMPOSTOS", " PERC_IMP ", "TIPO_IMPOSTO =33")
            AliqCofins = CDbl(IIf(Aliquota = "", 0, Aliquota))
            LBL_ALIQ_PIS.Text = "Alíquota Pis Cumulativo = " & AliqPis.ToString("0.00")
            LBL_ALIQ_COFINS.Text = "Alíquota Cofins Cumulativo = " & AliqCofins.ToString("0.00")
        Else
            Aliquota = ValorcampoTabela("GLB_IMPOSTOS", " PERC_IMP ", "TIPO_IMPOSTO = 1")
            AliqPis = CDbl(IIf(Aliquota = "", 0, Aliquota))
            Aliquota = ValorcampoTabela("GLB_IMPOSTOS", " PERC_IMP ", "TIPO_IMPOSTO =2")
            AliqCofins = CDbl(IIf(Aliquota = "", 0, Aliquota))
            LBL_ALIQ_PIS.Text = "Alíquota Pis Não Cumulativo = " & AliqPis.ToString("0.00")
            LBL_ALIQ_COFINS.Text = "Alíquota Cofins Não Cumulativo = " & AliqCofins.ToString("0.00")
        End If
    End Sub

    ''' <summary>
    ''' The form stays disabled for the whole run, and every early exit below re-enables it. Timer1
    ''' is switched on at once, but the label only moves once the stopwatch is started after
    ''' validation.
    ''' </summary>
    Private Sub CMD_GERAR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CMD_GERAR.Click
        Dim IndMov As Boolean
        Dim CodFil As String = ""
        Dim Coob As Object
        Dim Ds As New DataSet
        Dim Sql_ As String
        Me.Enabled = False
        Cronometro = New System.Diagnostics.Stopwatch()
        Timer1.Enabled = True
        Dim Rs_Fil, Rs_C, DsAgrup As DataSet
        Dim ct As Integer
        Dim FilialAtual As String = ""
        ' Sped.Clear runs before validation, so the writer is reset even when the run is rejected.
        Sped.Clear()
        ' Validadados returns False at the first failed check, and Critica has already shown the
        ' message by then.
        If Validadados() = False Then
            Me.Enabled = True
            Exit Sub
        End If
        Cronometro.Start()
        ' CodFil holds the selected branches as text. That text is spliced directly into the IN (
        ' ) lists of the queries below.
        CodFil = ItensSelecionadosLista(LST_FILIAIS)

        Rs_Fil = New DataSet : Rs_C = New DataSet : DsAgrup = New DataSet
        FilialAtual = ""
        MsgDisplay2("Pesquisando Filiais com movimento no período...")
        AgrupaFiliais = 0
        ' The end date decides whether register 0500 is produced. A period ending on or before the
        ' fixed cutoff turns it off, and any later end turns it on. The same flag decides whether
        ' CodCta is looked up and whether PlanoCntContabeis runs.
        If Date.Parse(MSK_DT_FIM.Text) <= "31/10/2017" Then
            Registro0500 = False
        Else
            Registro0500 = True
        End If
        ' AgrupaFiliais stays 0 unless a config row whose key contains usa_agrupamento_filial
        ' exists. A positive value makes each branch loop below get its branch list from the CGC
        ' through BuscaFiliaisAgrupadas, instead of using the single cd_filial.
        If RetornaRegistro(DsAgrup, "Select ISNULL(VALOR,0)VALOR From PRC_EMP_CONFIG Where cd_chave Like '%usa_agrupamento_filial%'") Then
            AgrupaFiliais = CInt(DsAgrup.Tables(0).Rows(0)("valor").ToString)
        End If

        ' In mode 0, PesquisaRegistros prepares SqlFil, which is run on the next line. If it
        ' returns no rows, the run stops with a message and no file is created.
        PesquisaRegistros(Date.Parse(MSK_DT_INI.Text), Date.Parse(MSK_DT_FIM.Text), CodFil, 0)
        If RetornaRegistro(Rs_Fil, SqlFil) Then
            If Registro0500 = True Then
                ' With 0500 on, CodCta takes the account number of the first credit account
                ' (TP_DESP_REC 1) linked to an active operation with TP_MOV 0 and TP_MOV_OP_TRANSA
                ' 1. A null account number becomes empty text.
                CodCta = ValorcampoTabela("GLB_MOV_OP_CNT_CTB VINC INNER JOIN GLB_MOV_OP MOV ON MOV.CD_MOV_OP = VINC.CD_MOV_OP INNER JOIN GLB_DESP_REC  ON VINC.CD_CTA_CRED = GLB_DESP_REC.CD_DESP_REC", "TOP 1 ISNULL(GLB_DESP_REC.NR_CNT,'')CD_CTA_CRED", "TP_DESP_REC = 1 " & _
                                           " AND MOV.TP_MOV = 0 And MOV.TP_MOV_OP_TRANSA = 1 And MOV.STS_MOV = 0")
            Else
                CodCta = ""
            End If
            CodCtaReduzida = False
            ' CodCtaReduzida is reset to False on every run. It becomes True only when the config
            ' key exists with VALOR 1.
            If RetornaRegistro(Ds, "SELECT ISNULL(CD_EMP,0) FROM PRC_EMP_CONFIG WHERE CD_CHAVE = 'CTA_REDUZIDA_REG_0500_SPED_CONTRIBUICOES' AND VALOR = 1") Then
                CodCtaReduzida = True
            End If

            ' Pre-check over every branch: finds days and registers that have sales in the period
            ' but no PDV_MAPA_RESUMO row. NFC-e registers, imported sales and import registers are
            ' ignored. The first gap found stops the run before the file exists, so each attempt
            ' reports only one missing summary.
            For cFL = 0 To Rs_Fil.Tables(0).Rows.Count - 1
                If AgrupaFiliais > 0 Then
                    ' In grouping mode, FilialAtual becomes the branch list for the CGC, and this
                    ' method does not assign FiliL_Rep_Agrup. The progress message therefore shows
                    ' whatever value it currently holds.
                    FilialAtual = BuscaFiliaisAgrupadas(Rs_Fil.Tables(0).Rows(cFL)("CGC").ToString)
                Else
                    FilialAtual = Rs_Fil.Tables(0).Rows(cFL)("cd_filial").ToString
                    FiliL_Rep_Agrup = CInt(Rs_Fil.Tables(0).Rows(cFL)("cd_filial").ToString)
                End If
                MsgDisplay2("Verificando se existem filiais com mapas resumos não informados...Filial: " & FiliL_Rep_Agrup)

                Sql_ = "select distinct pdv_vd.CD_FILIAL  ,day( pdv_vd.dt_vd )Dia  ,pdv_vd.cd_cx"
                Sql_ &= " from pdv_vd  inner join pdv_vd_it on "
                Sql_ &= " pdv_vd.CD_EMP = PDV_VD_IT.CD_EMP"
                Sql_ &= " and pdv_vd.CD_filial = PDV_VD_IT.CD_FILIAL"
                Sql_ &= " and pdv_vd.CD_VD  = PDV_VD_IT.CD_VD"
                Sql_ &= " and pdv_vd.DT_VD  = PDV_VD_IT.DT_VD"
                Sql_ &= " inner join pdv_cx on "
                Sql_ &= " pdv_vd.CD_EMP = pdv_cx.CD_EMP"
                Sql_ &= " and pdv_vd.CD_filial = pdv_cx.CD_FILIAL"
                Sql_ &= " and pdv_vd.CD_cx = pdv_cx.cd_cx"
                Sql_ &= " left join pdv_mapa_resumo on "
                Sql_ &= " pdv_mapa_resumo.cd_emp = pdv_vd.cd_emp"
                Sql_ &= " and   pdv_mapa_resumo.cd_filial = pdv_vd.cd_filial"
                Sql_ &= " and pdv_mapa_resumo.dt_ecf = pdv_vd.dt_vd "
                Sql_ &= " and pdv_mapa_resumo.cd_cx = pdv_vd.cd_cx"
                Sql_ &= " WHERE PDV_VD_IT.CD_EMP = 1 "
                Sql_ &= " and PDV_VD_IT.cd_filial  in ( " & FilialAtual & ")"
                ' Dates are sent to SQL in MM/dd/yyyy form through Retorna_Data, even though the
                ' text boxes hold dd/MM/yyyy.
                Sql_ &= " and  PDV_VD_IT.DT_VD BETWEEN " & Retorna_Data(Date.Parse(MSK_DT_INI.Text), "MM/dd/yyyy") & " AND " & Retorna_Data(Date.Parse(MSK_DT_FIM.Text), "MM/dd/yyyy")
                Sql_ &= " and  pdv_mapa_resumo.CD_FILIAL is null"
                Sql_ &= " and  isnull(pdv_cx.flag_nfce,0) = 0 "
                Sql_ &= " AND ISNULL(PDV_VD.ST_IMPORT,0) = 0 "
                Sql_ &= " AND ISNULL(PDV_CX.CX_IMPORTACAO,0) = 0"
                Sql_ &= " order by  pdv_vd.cd_filial, day( pdv_vd.dt_vd ) ,pdv_vd.cd_cx"
                If RetornaRegistro(Rs_C, Sql_) Then
                    For ct = 0 To Rs_C.Tables(0).Rows.Count - 1
                        ' Pads day and register to two digits; for example, day 5 at register 3
                        ' reads "dia 05 Caixa 03". It then stops the clock, re-enables the form
                        ' and leaves.
                        Call Critica("Não existe Mapa Resumo gravado para a Filial " & Rs_C.Tables(0).Rows(ct)("CD_FILIAL").ToString() & ", dia " & Integer.Parse(Rs_C.Tables(0).Rows(ct)("DIA").ToString()).ToString("00") & " Caixa " & Integer.Parse(Rs_C.Tables(0).Rows(ct)("CD_CX").ToString()).ToString("00") & "    Corrija este registro para que o arquivo seja gerado.")
                        Me.Enabled = True
                        Cronometro.Stop()
                        MsgDisplay2("Não foi possível gerar o arquivo. Veja Mapas resumos Não gravados em:")
                        MsgDisplay("Gestão Financeiro > Fechamento de Caixa > Mapa Resumo > Consulta por Período.")
                        Exit Sub
                    Next
                End If
            Next
        Else
            MsgDisplay("Não há registros para estes parâmetros.")
            MsgDisplay2("")
            Cronometro.Stop()
            Me.Enabled = True
            Exit Sub
        End If

        MsgDisplay2("")
        ' These counters are zeroed before block 0 because they are later passed into the writer
        ' calls for blocks 0, C, M and 1.
        Contador0150 = 0 : Contador0200 = 0 : Contador0400 = 0 : Contador0500 = 0 : contadorC491 = 0 : ContadorC495 = 0 : Contador1100 = 0 : Contador1500 = 0 : ContadorM200 = 0

        IndMov = False
        '' Bloco 0 Registro 0000
        RegSped = New Escrituracao_PisCofins_Digital()
        ' Header sequence: Empresa fills the company data for the end date and the selected
        ' branches. CriaArquivo then opens the output, named from the end date and NomeFilial.
        ' Contabilista adds the accountant data, and the first Bloco_0 call writes it all.
        Empresa(1, Date.Parse(MSK_DT_FIM.Text), CodFil)
        Call CriaArquivo(MSK_DT_FIM.Text, NomeFilial)

        Contabilista(1)
        '' Bloco 0 Registro 0100 (opcional)
        Call Sped.GerarArquivoTexto_Bloco_0(RegSped) ' --- OK

        RegSped = Nothing
        ' PesquisaRegistros runs again, now with mode 1, and SqlFil is re-run. The branch loops of
        ' blocks 0, A and C iterate the rows of this query.
        PesquisaRegistros(Date.Parse(MSK_DT_INI.Text), Date.Parse(MSK_DT_FIM.Text), CodFil, 1)

        If RetornaRegistro(Rs_Fil, SqlFil, 0) Then
            For cFL = 0 To Rs_Fil.Tables(0).Rows.Count - 1

                If AgrupaFiliais > 0 Then
                    FilialAtual = BuscaFiliaisAgrupadas(Rs_Fil.Tables(0).Rows(cFL)("CGC").ToString)
                Else
                    FilialAtual = Rs_Fil.Tables(0).Rows(cFL)("cd_filial").ToString
                    FiliL_Rep_Agrup = CInt(Rs_Fil.Tables(0).Rows(cFL)("cd_filial").ToString)
                End If
                MsgDisplay2("Gerando cadastros... Filial " & FiliL_Rep_Agrup)
                ' Each branch gets a fresh RegSped. Estabelecimentos, Clientes, Natureza, Produtos
                ' and Informacao_Complementar_0450 fill it, it is written, and it is dropped at
                ' the end of the iteration.
                RegSped = New Escrituracao_PisCofins_Digital

                Call Estabelecimentos(1, FiliL_Rep_Agrup, Date.Parse(MSK_DT_INI.Text), Date.Parse(MSK_DT_FIM.Text))      ' OK

                '' Bloco 0 Registro 0150 (um ou mais subordinadoao registro 0100 -  do Bloco 0)
                RsRegC = Clientes(FilialAtual, Date.Parse(MSK_DT_INI.Text), Date.Parse(MSK_DT_FIM.Text), 0, CInt(Rs_Fil.Tables(0).Rows(cFL)("REGIME_APURAC").ToString))   ' --OK  

                '' Bloco 0 Registro 0190 (um ou mais subordinado a registro 0100 -  do Bloco 0)
                Call Natureza(FilialAtual, Date.Parse(MSK_DT_INI.Text), Date.Parse(MSK_DT_FIM.Text), CInt(Rs_Fil.Tables(0).Rows(cFL)("REGIME_APURAC").ToString))  ' --- OK

                '' Bloco 0 Registro 0200 (um ou mais subordinado a registro 0001 -  do Bloco 0)
                '' Bloco 0 Registro 0205 (um ou mais subordinado a registro 0200 -  do Bloco 0)
                If CHK_SAT_RETIRA.Checked = False And CHK_SAT_INCLUI.Checked = False Then
                    ' The SAT boxes become the last two Produtos arguments as (retira, inclui):
                    ' both checked gives 1,1, retira only gives 1,0, and inclui only gives 0,1.
                    ' With neither box checked the call leaves both arguments out.
                    Call Produtos(FilialAtual, Date.Parse(MSK_DT_INI.Text), Date.Parse(MSK_DT_FIM.Text), 0, CInt(Rs_Fil.Tables(0).Rows(cFL)("REGIME_APURAC").ToString))
                ElseIf CHK_SAT_RETIRA.Checked = True And CHK_SAT_INCLUI.Checked = True Then
                    Call Produtos(FilialAtual, Date.Parse(MSK_DT_INI.Text), Date.Parse(MSK_DT_FIM.Text), 0, CInt(Rs_Fil.Tables(0).Rows(cFL)("REGIME_APURAC").ToString), 1, 1)
                ElseIf CHK_SAT_RETIRA.Checked = True And CHK_SAT_INCLUI.Checked = False Then
                    Call Produtos(FilialAtual, Date.Parse(MSK_DT_INI.Text), Date.Parse(MSK_DT_FIM.Text), 0, CInt(Rs_Fil.Tables(0).Rows(cFL)("REGIME_APURAC").ToString), 1, 0)
                Else
                    Call Produtos(FilialAtual, Date.Parse(MSK_DT_INI.Text), Date.Parse(MSK_DT_FIM.Text), 0, CInt(Rs_Fil.Tables(0).Rows(cFL)("REGIME_APURAC").ToString), 0, 1)
                End If

                '' Bloco 0 Registro 0220 (um ou mais subordinado a registro 0200 -  do Bloco 0)
                '' Bloco 0 Registro 0450 (um ou mais subordinado a registro 0001 e opcional)
                Call Informacao_Complementar_0450(FilialAtual, Date.Parse(MSK_DT_INI.Text), Date.Parse(MSK_DT_FIM.Text))    ' --OK
                '' Bloco 0 Registro 0500 (um ou mais subordinado a registro 0001 -  do Bloco 0) ( pelo menos um)  

                Coob = New Registros.Reg0190 : With Coob : .UNID = "01" : .DESCR = "UN" : End With
                ' Every branch also gets the same 0190 unit record, UNID "01" and DESCR "UN", set
                ' after Natureza has run.
                RegSped.R0190 = Coob

                ' Only the last branch adds the 0500 chart of accounts (when enabled) and passes
                ' the 0150/0200/0400/0500 counters to the writer. Earlier branches pass only the
                ' branch count.
                If cFL = (Rs_Fil.Tables(0).Rows.Count - 1) Then
                    If Dados.Registro0500 = True Then
                        PlanoCntContabeis(CodFil, Date.Parse(MSK_DT_INI.Text), Date.Parse(MSK_DT_FIM.Text), CInt(Rs_Fil.Tables(0).Rows(cFL)("REGIME_APURAC").ToString))   ' --- OK
                    End If

                    Call Sped.GerarArquivoTexto_Bloco_0(RegSped, "", 0, Rs_Fil.Tables(0).Rows.Count, Contador0150, Contador0200, Contador0400, Contador0500)
                Else
                    Call Sped.GerarArquivoTexto_Bloco_0(RegSped, "", 0, Rs_Fil.Tables(0).Rows.Count) ' --- OK
                End If

                '0900
                If CHK_FORA_PRAZO.Checked And cFL = (Rs_Fil.Tables(0).Rows.Count - 1) Then
                    ' Register 0900 is produced once, on the last branch, and only when
                    ' CHK_FORA_PRAZO is checked. It covers all selected branches and is written by
                    ' a separate Bloco_0 call.
                    GeraRegistro0900(CodFil, Date.Parse(MSK_DT_INI.Text), Date.Parse(MSK_DT_FIM.Text))
                    Call Sped.GerarArquivoTexto_Bloco_0(RegSped)
                End If

                RegSped = Nothing
            Next
        End If

        RegSped = New Escrituracao_PisCofins_Digital()

        ' Block 0 closes with a 0990 record whose QTD_LIN_0 is set to 0 in this method.
        Coob = New Registros.Reg0990

        With Coob
            .QTD_LIN_0 = 0
        End With

        RegSped.R0990 = Coob

        Call Sped.GerarArquivoTexto_Bloco_0(RegSped, "", 0, Rs_Fil.Tables(0).Rows.Count)

        RegSped = Nothing
        ' --------------------------------------------------------- Fim Bloco 0  --OK
        ''Bloco A ( Documentos Fiscais Serviços Sujeitos do ISS )

        MsgDisplay2("Pesquisando notas de Serviço no período...")
        ' Block A movement check, as a union of three sources: service invoices (TP_MOV 32) issued
        ' in the period; service entries in the period for branches whose regime is 0 or null; and
        ' sale items tied to an RPS whose competence date falls in the period. Invoice rows under
        ' operations with FLAG_NAO_GERAR_ARQ_SPED set are excluded.
        Sql_ = " SELECT EST_NF_SAI.CD_FILIAL "
        Sql_ &= "    FROM   EST_NF_SAI INNER JOIN "
        Sql_ &= "    EST_NF_SAI_IT ON  "
        Sql_ &= " EST_NF_SAI.CD_EMP = EST_NF_SAI_IT.CD_EMP"
        Sql_ &= "              AND  EST_NF_SAI.CD_FILIAL =  EST_NF_SAI_IT.CD_FILIAL AND "
        Sql_ &= " EST_NF_SAI.CD_NF = EST_NF_SAI_IT.CD_NF"
        Sql_ &= "             INNER JOIN GLB_NT_OP ON  EST_NF_SAI_IT.CD_NT_OP =  GLB_NT_OP.CD_NT_OP "
        Sql_ &= "       INNER JOIN GLB_MOV_OP ON  EST_NF_SAI.CD_NT_MOV =  GLB_MOV_OP.CD_MOV_OP "
        Sql_ &= " WHERE EST_NF_SAI.CD_FILIAL    in ( " & CodFil & ")"
        Sql_ &= " and EST_NF_SAI.DT_EMI_NF BETWEEN " & Retorna_Data(Date.Parse(MSK_DT_INI.Text), "MM/dd/yyyy") & " AND " & Retorna_Data(Date.Parse(MSK_DT_FIM.Text), "MM/dd/yyyy")
        Sql_ &= " and GLB_MOV_OP.TP_MOV = 32   "
        Sql_ &= " and EST_NF_SAI.CD_EMP = 1 "
        Sql_ &= " AND  GLB_MOV_OP.FLAG_NAO_GERAR_ARQ_SPED = 0"
        Sql_ &= " UNION "
        Sql_ &= " SELECT EST_NF_ENT.CD_FILIAL "
        Sql_ &= "   FROM   EST_NF_ENT INNER JOIN"
        Sql_ &= "   EST_NF_ENT_IT ON  "
        Sql_ &= "   EST_NF_ENT.CD_EMP = EST_NF_ENT_IT.CD_EMP"
        Sql_ &= "  And EST_NF_ENT.CD_FILIAL = EST_NF_ENT_IT.CD_FILIAL   "
        Sql_ &= "  And EST_NF_ENT.CD_NF = EST_NF_ENT_IT.CD_NF   "
        Sql_ &= "  INNER JOIN GLB_NT_OP ON  EST_NF_ENT_IT.CD_NT_OP =  GLB_NT_OP.CD_NT_OP "
        Sql_ &= "  INNER JOIN GLB_MOV_OP ON  EST_NF_ENT.CD_NT_MOV =  GLB_MOV_OP.CD_MOV_OP"
        Sql_ &= "  INNER JOIN PRC_FILIAL ON "
        Sql_ &= "  PRC_FILIAL.CD_EMP = EST_NF_ENT.CD_EMP  "
        Sql_ &= "  AND PRC_FILIAL.CD_FILIAL = EST_NF_ENT.CD_FILIAL   "
        Sql_ &= " WHERE EST_NF_ENT.CD_FILIAL    in ( " & CodFil & ")"
        Sql_ &= " And EST_NF_ENT.DT_ENT BETWEEN " & Retorna_Data(Date.Parse(MSK_DT_INI.Text), "MM/dd/yyyy") & " And " & Retorna_Data(Date.Parse(MSK_DT_FIM.Text), "MM/dd/yyyy")
        Sql_ &= " And GLB_MOV_OP.TP_MOV = 32 "
        Sql_ &= " And EST_NF_ENT.CD_EMP = 1"
        Sql_ &= " And  GLB_MOV_OP.FLAG_NAO_GERAR_ARQ_SPED = 0"
        Sql_ &= " And  ISNULL(PRC_FILIAL.TP_REGIME_APURAC_PIS_COFINS ,0) = 0"

        Sql_ &= " UNION "
        Sql_ &= " SELECT PDV_VD_IT_EST_RPS.CD_FILIAL "
        Sql_ &= "    FROM   PDV_VD_IT_EST_RPS INNER JOIN  PDV_VD_IT ON  "
        Sql_ &= "       PDV_VD_IT_EST_RPS.CD_EMP = PDV_VD_IT.CD_EMP"
        Sql_ &= "       And PDV_VD_IT_EST_RPS.CD_FILIAL =  PDV_VD_IT.CD_FILIAL"
        Sql_ &= "       And PDV_VD_IT_EST_RPS.CD_VD = PDV_VD_IT.CD_VD"
        Sql_ &= "       And PDV_VD_IT_EST_RPS.CD_IT = PDV_VD_IT.CD_IT"
        Sql_ &= "  INNER JOIN PDV_VD ON "
        Sql_ &= "       PDV_VD.CD_EMP = PDV_VD_IT.CD_EMP"
        Sql_ &= "       And PDV_VD.CD_FILIAL =  PDV_VD_IT.CD_FILIAL"
        Sql_ &= "       And PDV_VD.CD_VD = PDV_VD_IT.CD_VD"
        Sql_ &= "  INNER JOIN EST_RPS ON "
        Sql_ &= "  EST_RPS.CD_EMP  =  PDV_VD_IT_EST_RPS.CD_EMP "
        Sql_ &= "  AND  EST_RPS.CD_FILIAL  =  PDV_VD_IT_EST_RPS.CD_FILIAL "
        Sql_ &= "  AND EST_RPS.ID  =  PDV_VD_IT_EST_RPS.ID "
        Sql_ &= " WHERE PDV_VD.CD_EMP = 1 "
        Sql_ &= " And PDV_VD.CD_FILIAL IN ( " & CodFil & ")"
        ' Converting DT_COMP to text with style 101 and back drops its time part, so BETWEEN
        ' compares whole days.
        Sql_ &= " And CONVERT(DATETIME ,CONVERT( CHAR,EST_RPS.DT_COMP,101)) BETWEEN " & Retorna_Data(Date.Parse(MSK_DT_INI.Text), "MM/dd/yyyy") & " And " & Retorna_Data(Date.Parse(MSK_DT_FIM.Text), "MM/dd/yyyy")
        Sql_ &= " And PDV_VD_IT.ST_IT = 1"
        Sql_ &= " And PDV_VD.ST_VD = 0 "

        Dim TotNotasA As Integer

        If RetornaRegistro(Rs_Fil, Sql_, 0) Then
            ' TotNotasA keeps the number of rows from the block A check, and block C later passes
            ' it to its writer.
            TotNotasA = Rs_Fil.Tables(0).Rows.Count

            RegSped = New Escrituracao_PisCofins_Digital()
            Coob = New Registros.RegA001 : With Coob : .IND_MOV = 0 : End With
            RegSped.A001 = Coob

            ' A001 with IND_MOV 0 is written first. After that, each SqlFil branch gets its own
            ' RegSped, which Notas_Bloco_A fills before it is written.
            Call Sped.GerarArquivoTexto_Bloco_A(RegSped, "", 0, ContadorRegistroC010)

            IndMov = True
            If RetornaRegistro(Rs_Fil, SqlFil, 0) Then
                For cFL = 0 To Rs_Fil.Tables(0).Rows.Count - 1

                    RegSped = New Escrituracao_PisCofins_Digital()
                    If AgrupaFiliais > 0 Then
                        FilialAtual = BuscaFiliaisAgrupadas(Rs_Fil.Tables(0).Rows(cFL)("CGC").ToString)
                    Else
                        FilialAtual = Rs_Fil.Tables(0).Rows(cFL)("cd_filial").ToString
                        FiliL_Rep_Agrup = CInt(Rs_Fil.Tables(0).Rows(cFL)("cd_filial").ToString)
                    End If

                    MsgDisplay2("Gerando Filial " & FiliL_Rep_Agrup)
                    ' IndMov was set True just above, so on this path every branch goes through
                    ' Notas_Bloco_A.
                    If IndMov = True Then
                        Call Notas_Bloco_A(FilialAtual, Date.Parse(MSK_DT_INI.Text), Date.Parse(MSK_DT_FIM.Text), Rs_Fil.Tables(0).Rows(cFL)("CGC").ToString, CInt(Rs_Fil.Tables(0).Rows(cFL)("REGIME_APURAC").ToString))
                        Call Sped.GerarArquivoTexto_Bloco_A(RegSped)
                    End If
                    RegSped = Nothing

                Next
                RegSped = New Escrituracao_PisCofins_Digital()

                Coob = New Registros.RegA990
                With Coob
                    .QTD_LIN_A = 0
                End With

                RegSped.A990 = Coob

                Call Sped.GerarArquivoTexto_Bloco_A(RegSped)
            End If
        Else
            ' With no movement, A001 with IND_MOV 1 and A990 with 2 lines are written together in
            ' one call.
            IndMov = False

            RegSped = New Escrituracao_PisCofins_Digital()
            Coob = New Registros.RegA001 : With Coob : .IND_MOV = 1 : End With
            RegSped.A001 = Coob

            Coob = New Registros.RegA990
            With Coob
                .QTD_LIN_A = 2 ' Total de linhas do bloco A
            End With
            RegSped.A990 = Coob

            Call Sped.GerarArquivoTexto_Bloco_A(RegSped)
        End If

        If RetornaRegistro(Rs_Fil, SqlFil, 0) Then
            ' ContadorRegistroC010 is set to the SqlFil row count before C001 is written. Optional
            ' arguments left blank take the writer's declared defaults.
            ContadorRegistroC010 = Rs_Fil.Tables(0).Rows.Count

            ' Bloco C ( Documentos Fiscais, Notas Fiscais Modelo 01 e 1-A )
            RegSped = New Escrituracao_PisCofins_Digital()
            Coob = New Registros.RegC001 : With Coob : .IND_MOV = 0 : End With
            RegSped.C001 = Coob
            Call Sped.GerarArquivoTexto_Bloco_C(RegSped, "", 0, ContadorRegistroC010, , , , , , , CodVersao)

            For cFL = 0 To Rs_Fil.Tables(0).Rows.Count - 1

                RegSped = New Escrituracao_PisCofins_Digital()
                If AgrupaFiliais > 0 Then
                    FilialAtual = BuscaFiliaisAgrupadas(Rs_Fil.Tables(0).Rows(cFL)("CGC").ToString)
                Else
                    FilialAtual = Rs_Fil.Tables(0).Rows(cFL)("cd_filial").ToString
                    FiliL_Rep_Agrup = CInt(Rs_Fil.Tables(0).Rows(cFL)("cd_filial").ToString)
                End If

                MsgDisplay2("Gerando Filial " & FiliL_Rep_Agrup)

                RegSped = New Escrituracao_PisCofins_Digital

                Coob = New Registros.RegC010
                Coob.CNPJ = RetiraCaracteresEspeciais(CStr(Rs_Fil.Tables(0).Rows(cFL)("CGC")))

                ' IND_ESCRI is 1 when either consolidation box is checked, and 2 otherwise.
                If CHK_CONSOLID_SAI.Checked = True Or CHK_CONSOLID_ENT.Checked = True Then
                    Coob.IND_ESCRI = 1
                Else
                    Coob.IND_ESCRI = 2
                End If

                Coob.COD_FILIAL = FiliL_Rep_Agrup
                RegSped.C010.Add(Coob)
                ' Entry records: a consolidated C190 when CHK_CONSOLID_ENT is checked, otherwise
                ' individual C100 in mode 0. Either way they are produced only for branches whose
                ' Regime_Apurac is 0.
                If CHK_CONSOLID_ENT.Checked Then
                    If CDbl(Rs_Fil.Tables(0).Rows(cFL)("Regime_Apurac").ToString) = 0 Then Call Notas_Bloco_C_190(FilialAtual, Date.Parse(MSK_DT_INI.Text), Date.Parse(MSK_DT_FIM.Text))

                Else
                    If CDbl(Rs_Fil.Tables(0).Rows(cFL)("Regime_Apurac").ToString) = 0 Then Call Notas_Bloco_C_100(FilialAtual, Date.Parse(MSK_DT_INI.Text), Date.Parse(MSK_DT_FIM.Text), 0)

                End If

                ' Output records: a consolidated C180 when CHK_CONSOLID_SAI is checked. Otherwise
                ' the branch gets C100 in mode 1, NFC-e C100 with the SAT flags, ECF records, and,
                ' for regime 0, C500 and C860 as well.
                If CHK_CONSOLID_SAI.Checked Then
                    Call Notas_Bloco_C_180(FilialAtual, Date.Parse(MSK_DT_INI.Text), Date.Parse(MSK_DT_FIM.Text))
                Else
                    ' C100 nota fiscal consumidor 21
                    Call Notas_Bloco_C_100(FilialAtual, Date.Parse(MSK_DT_INI.Text), Date.Parse(MSK_DT_FIM.Text), 1)

                    If CHK_SAT_RETIRA.Checked = False And CHK_SAT_INCLUI.Checked = False Then
                        ' The NFC-e SAT flags are passed as (retira, inclui), with 0,0 sent when
                        ' neither box is checked.
                        Call Notas_Bloco_C_100_NFC_e(FilialAtual, Date.Parse(MSK_DT_INI.Text), Date.Parse(MSK_DT_FIM.Text), 0, 0)
                    ElseIf CHK_SAT_RETIRA.Checked = True And CHK_SAT_INCLUI.Checked = True Then
                        Call Notas_Bloco_C_100_NFC_e(FilialAtual, Date.Parse(MSK_DT_INI.Text), Date.Parse(MSK_DT_FIM.Text), 1, 1)
                    ElseIf CHK_SAT_RETIRA.Checked = True And CHK_SAT_INCLUI.Checked = False Then
                        Call Notas_Bloco_C_100_NFC_e(FilialAtual, Date.Parse(MSK_DT_INI.Text), Date.Parse(MSK_DT_FIM.Text), 1, 0)
                    Else
                        Call Notas_Bloco_C_100_NFC_e(FilialAtual, Date.Parse(MSK_DT_INI.Text), Date.Parse(MSK_DT_FIM.Text), 0, 1)
                    End If


                    ' CHK_CONSOLID_SAI is always unchecked inside this branch. So the consolidated
                    ' C490 path is taken only when CHK_CONSOLID_ENT is checked, and C400 is used
                    ' otherwise.
                    If CHK_CONSOLID_SAI.Checked = True Or CHK_CONSOLID_ENT.Checked = True Then
                        Call RegistrosECF_C490(FilialAtual, Date.Parse(MSK_DT_INI.Text), Date.Parse(MSK_DT_FIM.Text))
                    Else
                        Call RegistrosECF_C400(FilialAtual, Date.Parse(MSK_DT_INI.Text), Date.Parse(MSK_DT_FIM.Text))
                    End If

                    If CDbl(Rs_Fil.Tables(0).Rows(cFL)("Regime_Apurac").ToString) = 0 Then Call Notas_Bloco_C_500(FilialAtual, Date.Parse(MSK_DT_INI.Text), Date.Parse(MSK_DT_FIM.Text))
                    If CDbl(Rs_Fil.Tables(0).Rows(cFL)("Regime_Apurac").ToString) = 0 Then Call Notas_Bloco_C_860(FilialAtual, Date.Parse(MSK_DT_INI.Text), Date.Parse(MSK_DT_FIM.Text))
                End If

                If cFL = (Rs_Fil.Tables(0).Rows.Count - 1) Then
                    ' The last branch passes the C491/C495 counters without TotNotasA, while
                    ' earlier branches also pass TotNotasA.
                    Call Sped.GerarArquivoTexto_Bloco_C(RegSped, "", 0, ContadorRegistroC010, , , , , contadorC491, ContadorC495, CodVersao)
                Else
                    Call Sped.GerarArquivoTexto_Bloco_C(RegSped, "", 0, ContadorRegistroC010, , , , TotNotasA, contadorC491, ContadorC495, CodVersao)
                End If
                RegSped = Nothing
            Next

            RegSped = New Escrituracao_PisCofins_Digital()

            ' C990 closes block C with QTD_LIN_C 0. It is written with the same arguments as the
            ' non-last branches.
            Coob = New Registros.RegC990
            With Coob
                .QTD_LIN_C = 0
            End With

            RegSped.C990 = Coob
            Call Sped.GerarArquivoTexto_Bloco_C(RegSped, "", 0, ContadorRegistroC010, , , , TotNotasA, contadorC491, ContadorC495, CodVersao)
        End If

        Dim SQL_D As String = ""
        ' Block D movement check: entries and outputs with TP_MOV 29, 47 or 63 in the period.
        ' Without grouping the branch code is selected as well, so DISTINCT gives one row per
        ' branch. With grouping only the CGC is selected, so there is one row per CGC.
        SQL_D = "SELECT DISTINCT  prc_Filial.CGC"
        If AgrupaFiliais = 0 Then SQL_D &= " , est_nf_ent.cd_Filial"
        SQL_D &= " FROM   EST_NF_ENT INNER JOIN"
        SQL_D &= " GLB_MOV_OP ON  EST_NF_ENT.CD_NT_MOV =  GLB_MOV_OP.CD_MOV_OP"
        SQL_D &= "  INNER JOIN prc_Filial"
        SQL_D &= "  ON   est_nf_ent.cd_emp    = prc_Filial.cd_emp"
        SQL_D &= "  And  est_nf_ent.cd_filial = prc_Filial.cd_filial"
        SQL_D &= " WHERE EST_NF_ENT.CD_FILIAL    in ( " & CodFil & ")"
        SQL_D &= " And EST_NF_ENT.DT_ENT BETWEEN " & Retorna_Data(Date.Parse(MSK_DT_INI.Text), "MM/dd/yyyy") & " And " & Retorna_Data(Date.Parse(MSK_DT_FIM.Text), "MM/dd/yyyy")
        SQL_D &= " And GLB_MOV_OP.TP_MOV IN (29,47,63) "

        SQL_D &= " And EST_NF_ENT.CD_EMP = 1"
        SQL_D &= " And  GLB_MOV_OP.FLAG_NAO_GERAR_ARQ_SPED = 0"
        SQL_D &= " UNION SELECT distinct prc_Filial.CGC"
        If AgrupaFiliais = 0 Then SQL_D &= " , est_nf_sai.cd_Filial"
        SQL_D &= " FROM   EST_NF_SAI INNER JOIN"
        SQL_D &= "             EST_NF_SAI_IT ON  "
        SQL_D &= " EST_NF_SAI.CD_EMP = EST_NF_SAI_IT.CD_EMP"
        SQL_D &= "              And  EST_NF_SAI.CD_FILIAL =  EST_NF_SAI_IT.CD_FILIAL And "
        SQL_D &= " EST_NF_SAI.CD_NF = EST_NF_SAI_IT.CD_NF"
        SQL_D &= "             INNER JOIN GLB_NT_OP ON  EST_NF_SAI_IT.CD_NT_OP =  GLB_NT_OP.CD_NT_OP "
        SQL_D &= "       INNER JOIN GLB_MOV_OP ON  EST_NF_SAI.CD_NT_MOV =  GLB_MOV_OP.CD_MOV_OP "
        SQL_D &= " iNNER JOIN prc_Filial"
        SQL_D &= " ON    est_nf_sai.cd_emp    = prc_Filial.cd_emp"
        SQL_D &= " And     est_nf_sai.cd_filial = prc_Filial.cd_filial"
        SQL_D &= " WHERE EST_NF_SAI.CD_FILIAL in ( " & CodFil & ")"
        SQL_D &= "     And EST_NF_SAI.DT_EMI_NF BETWEEN " & Retorna_Data(Date.Parse(MSK_DT_INI.Text), "MM/dd/yyyy") & " And " & Retorna_Data(Date.Parse(MSK_DT_FIM.Text), "MM/dd/yyyy")
        SQL_D &= "     And GLB_MOV_OP.TP_MOV IN (29,47,63)   "
        SQL_D &= "     And EST_NF_SAI.CD_EMP = 1 "
        SQL_D &= "     And  GLB_MOV_OP.FLAG_NAO_GERAR_ARQ_SPED = 0 "
        If RetornaRegistro(Rs_Fil, SQL_D, 0) Then
            ' ContadorRegistroD010 is the row count, which is the number of D010 records. Each row
            ' gets D010 plus D100 and D500 and is written on its own.
            ContadorRegistroD010 = Rs_Fil.Tables(0).Rows.Count
            RegSped = New Escrituracao_PisCofins_Digital()
            Coob = New Registros.RegD001 : With Coob : .IND_MOV = 0 : End With
            RegSped.D001 = Coob
            Call Sped.GerarArquivoTexto_Bloco_D(RegSped, "", 0, ContadorRegistroD010)

            For cFL = 0 To Rs_Fil.Tables(0).Rows.Count - 1

                RegSped = New Escrituracao_PisCofins_Digital()
                If AgrupaFiliais > 0 Then
                    FilialAtual = BuscaFiliaisAgrupadas(Rs_Fil.Tables(0).Rows(cFL)("CGC").ToString)
                Else
                    FilialAtual = Rs_Fil.Tables(0).Rows(cFL)("cd_filial").ToString
                    FiliL_Rep_Agrup = CInt(Rs_Fil.Tables(0).Rows(cFL)("cd_filial").ToString)
                End If

                MsgDisplay2("Gerando Filial " & FiliL_Rep_Agrup)

                RegSped = New Escrituracao_PisCofins_Digital

                Coob = New Registros.RegD010
                Coob.CNPJ = RetiraCaracteresEspeciais(CStr(Rs_Fil.Tables(0).Rows(cFL)("CGC")))
                Coob.COD_FILIAL = FiliL_Rep_Agrup
                RegSped.D010.Add(Coob)

                Call Notas_Bloco_D_100(FilialAtual, Date.Parse(MSK_DT_INI.Text), Date.Parse(MSK_DT_FIM.Text))
                Call Notas_Bloco_D_500(FilialAtual, Date.Parse(MSK_DT_INI.Text), Date.Parse(MSK_DT_FIM.Text))

                Call Sped.GerarArquivoTexto_Bloco_D(RegSped, "", 0, ContadorRegistroD010)
            Next
            RegSped = New Escrituracao_PisCofins_Digital()
            Coob = New Registros.RegD990 : With Coob : .QTD_LIN_D = 0 : End With
            RegSped.D990 = Coob
            Call Sped.GerarArquivoTexto_Bloco_D(RegSped, "", 0, ContadorRegistroD010)
        Else
            ' With no movement, D001 with IND_MOV 1 and D990 with 2 lines are written in one call.
            RegSped = New Escrituracao_PisCofins_Digital()
            Coob = New Registros.RegD001 : With Coob : .IND_MOV = 1 : End With
            RegSped.D001 = Coob
            Coob = New Registros.RegD990 : With Coob : .QTD_LIN_D = 2 : End With
            RegSped.D990 = Coob
            Call Sped.GerarArquivoTexto_Bloco_D(RegSped, "", 0, ContadorRegistroD010)
        End If

        ''/* Inicio Bloco F */
        Dim sqlF As String = ""

        ' Block F movement check: branches with F100 or F120 rows dated in the period, each paired
        ' with its CGC.
        sqlF = " SELECT DISTINCT CTB_EFD_F100.CD_FILIAL , CGC "
        sqlF &= " FROM CTB_EFD_F100 INNER JOIN PRC_FILIAL ON "
        sqlF &= " CTB_EFD_F100.CD_EMP = PRC_FILIAL.CD_EMP "
        sqlF &= " And CTB_EFD_F100.CD_FILIAL = PRC_FILIAL.CD_FILIAL "
        sqlF &= " WHERE  CTB_EFD_F100.CD_EMP = 1 "
        sqlF &= "     And CTB_EFD_F100.CD_FILIAL in ( " & CodFil & ")"
        sqlF &= "     And CTB_EFD_F100.DT_OPER BETWEEN " & Retorna_Data(Date.Parse(MSK_DT_INI.Text), "MM/dd/yyyy") & " And " & Retorna_Data(Date.Parse(MSK_DT_FIM.Text), "MM/dd/yyyy")
        sqlF &= " UNION "
        sqlF &= " SELECT DISTINCT CTB_EFD_F120.CD_FILIAL , CGC "
        sqlF &= " FROM CTB_EFD_F120 INNER JOIN PRC_FILIAL ON "
        sqlF &= " CTB_EFD_F120.CD_EMP = PRC_FILIAL.CD_EMP "
        sqlF &= " And CTB_EFD_F120.CD_FILIAL = PRC_FILIAL.CD_FILIAL "
        sqlF &= " WHERE  CTB_EFD_F120.CD_EMP = 1 "
        sqlF &= "     And CTB_EFD_F120.CD_FILIAL IN ( " & CodFil & ")"
        sqlF &= "     And CTB_EFD_F120.DT_OPER BETWEEN " & Retorna_Data(Date.Parse(MSK_DT_INI.Text), "MM/dd/yyyy") & " And " & Retorna_Data(Date.Parse(MSK_DT_FIM.Text), "MM/dd/yyyy")

        If RetornaRegistro(Rs_Fil, sqlF, 0) Then '__________________________________________________F100 OK

            ContadorRegistroF010 = Rs_Fil.Tables(0).Rows.Count
            ' TotNotasA is overwritten with the F row count; block C has already used the earlier
            ' value.
            TotNotasA = Rs_Fil.Tables(0).Rows.Count

            RegSped = New Escrituracao_PisCofins_Digital()
            Coob = New Registros.RegF001 : With Coob : .IND_MOV = 0 : End With
            RegSped.F001 = Coob
            Call Sped.GerarArquivoTexto_Bloco_F(RegSped, "", 0, ContadorRegistroF010)
            ' Unlike blocks C and D, a single RegSped collects F010, F100 and F120 for every
            ' branch. It is written once, together with F990.
            RegSped = New Escrituracao_PisCofins_Digital()

            For cFL = 0 To Rs_Fil.Tables(0).Rows.Count - 1

                If AgrupaFiliais > 0 Then
                    FilialAtual = BuscaFiliaisAgrupadas(Rs_Fil.Tables(0).Rows(cFL)("CGC").ToString)
                Else
                    FilialAtual = Rs_Fil.Tables(0).Rows(cFL)("cd_filial").ToString
                    FiliL_Rep_Agrup = CInt(Rs_Fil.Tables(0).Rows(cFL)("cd_filial").ToString)
                End If

                MsgDisplay2("Gerando Filial " & FiliL_Rep_Agrup)

                Coob = New Registros.RegF010
                Coob.CNPJ = RetiraCaracteresEspeciais(CStr(Rs_Fil.Tables(0).Rows(cFL)("CGC")))
                ' COD_FILIAL here comes straight from the row's CD_FILIAL, whereas C010 and D010
                ' use FiliL_Rep_Agrup.
                Coob.COD_FILIAL = Rs_Fil.Tables(0).Rows(cFL)("CD_FILIAL")
                RegSped.F010.Add(Coob)

                Call Notas_Bloco_F_100(FilialAtual, Date.Parse(MSK_DT_INI.Text), Date.Parse(MSK_DT_FIM.Text))
                Call Notas_Bloco_F_120(FilialAtual, Date.Parse(MSK_DT_INI.Text), Date.Parse(MSK_DT_FIM.Text))

            Next
            Coob = New Registros.RegF990
            With Coob
                .QTD_LIN_f = 0
            End With
            RegSped.F990 = Coob
            Call Sped.GerarArquivoTexto_Bloco_F(RegSped, "", 0, ContadorRegistroF010)
        Else
            ' With no movement, F001 with IND_MOV 1 and F990 with 2 lines are set on the current
            ' RegSped and written together.
            Coob = New Registros.RegF001 : With Coob : .IND_MOV = 1 : End With
            RegSped.F001 = Coob
            Coob = New Registros.RegF990
            With Coob
                .QTD_LIN_F = 2 ' Total de linhas do bloco F
            End With
            RegSped.F990 = Coob
            Call Sped.GerarArquivoTexto_Bloco_F(RegSped)

        End If

        ' Bloco M, Registro M001
        Sql = " Select DISTINCT"
        ' Block M movement check, as a union of: entries with a positive PIS base at regime-0
        ' branches; stored M400/M800 rows for the start month; active outputs carrying PIS or
        ' COFINS; sale items carrying those values; and outputs flagged FLAG_LC_224_2025 whose
        ' number is not in a validated voided range.
        Sql &= " est_nf_ent.cd_filial"
        Sql &= " FROM    est_nf_ent INNER JOIN PRC_FILIAL ON   est_nf_ent.CD_EMP = PRC_FILIAL.CD_EMP "
        Sql &= " And est_nf_ent.CD_FILIAL = PRC_FILIAL.CD_FILIAL "
        Sql &= " INNER JOIN EST_NF_ENT_IT "
        Sql &= " On    EST_NF_ENT_IT.CD_EMP    = EST_NF_ENT.CD_EMP"
        Sql &= " And   EST_NF_ENT_IT.CD_FILIAL = EST_NF_ENT.CD_FILIAL"
        Sql &= " And   EST_NF_ENT_IT.CD_NF     = EST_NF_ENT.CD_NF"
        Sql &= " WHERE est_nf_ent.DT_ENT  BETWEEN " & Retorna_Data(MSK_DT_INI.Text, "MM/dd/yyyy") & " And " & Retorna_Data(MSK_DT_FIM.Text, "MM/dd/yyyy")
        Sql &= " And est_nf_ent.CD_FILIAL IN ( " & CodFil & ")"
        Sql &= " And est_nf_ent.CD_EMP = 1 "
        Sql &= " And ISNULL(PRC_FILIAL.TP_REGIME_APURAC_PIS_COFINS,0) = 0"
        Sql &= " AND EST_NF_ENT_IT.VLR_BASE_PIS  > 0 "
        Sql &= " UNION "
        Sql &= " Select CD_FILIAL"
        Sql &= " FROM CTB_PIS_COFINS_M400_M800"
        Sql &= "  WHERE CD_EMP = 1 "
        Sql &= "  And CD_FILIAL  IN ( " & CodFil & ")"
        ' The year and the month both come from the start date, as in block 1.
        Sql &= "  And ANO_APURAC = YEAR( " & Retorna_Data(MSK_DT_INI.Text, "MM/dd/yyyy") & ")"
        Sql &= "  And MES_APURAC = Month (" & Retorna_Data(MSK_DT_INI.Text, "MM/dd/yyyy") & ")"
        Sql &= " UNION "
        ' Some branches of the union select CD_EMP rather than the branch code. Only whether any
        ' row comes back is used, to set IND_MOV.
        Sql &= "  SELECT DISTINCT  EST_NF_SAI.CD_EMP"
        Sql &= "  FROM    EST_NF_SAI"
        Sql &= "          INNER JOIN EST_NF_SAI_IT"
        Sql &= "          ON      EST_NF_SAI_IT.CD_EMP    = EST_NF_SAI.CD_EMP"
        Sql &= "          AND     EST_NF_SAI_IT.CD_FILIAL = EST_NF_SAI.CD_FILIAL"
        Sql &= "          AND     EST_NF_SAI_IT.CD_NF     = EST_NF_SAI.CD_NF"
        Sql &= "          INNER JOIN GLB_MOV_OP"
        Sql &= "          ON      GLB_MOV_OP.CD_MOV_OP = EST_NF_SAI.CD_NT_MOV"
        Sql &= "  WHERE   EST_NF_SAI.CD_EMP            = 1"
        Sql &= "  AND     EST_NF_SAI.CD_FILIAL IN ( " & CodFil & ")"
        Sql &= "  AND     EST_NF_SAI.DT_EMI_NF BETWEEN " & Retorna_Data(MSK_DT_INI.Text, "MM/dd/yyyy") & " And " & Retorna_Data(MSK_DT_FIM.Text, "MM/dd/yyyy")
        Sql &= "  AND     EST_NF_SAI.STS_NF                  = 0"
        Sql &= "  AND     GLB_MOV_OP.FLAG_NAO_GERAR_ARQ_SPED = 0"
        Sql &= "  AND     ( EST_NF_SAI_IT.VLR_PIS + EST_NF_SAI_IT.VLR_COFINS) > 0 "
        Sql &= " UNION "
        Sql &= "  SELECT distinct V_PDV_VD_IT.CD_EMP"
        Sql &= "  FROM   V_PDV_VD_IT"
        Sql &= "  WHERE  V_PDV_VD_IT.CD_EMP = 1"
        Sql &= "  AND    V_PDV_VD_IT.CD_FILIAL IN ( " & CodFil & ")"
        Sql &= "  AND    V_PDV_VD_IT.DT_VD BETWEEN " & Retorna_Data(MSK_DT_INI.Text, "MM/dd/yyyy") & " And " & Retorna_Data(MSK_DT_FIM.Text, "MM/dd/yyyy")
        Sql &= "  AND    (V_PDV_VD_IT.VLR_PIS + V_PDV_VD_IT.VLR_COFINS ) > 0 "
        Sql &= " UNION "
        Sql &= "  SELECT DISTINCT  N.CD_EMP"
        Sql &= "   FROM   EST_NF_SAI AS N INNER JOIN "
        Sql &= "   EST_NF_SAI_IT AS I ON N.CD_EMP = I.CD_EMP AND N.CD_FILIAL = I.CD_FILIAL AND N.CD_NF = I.CD_NF INNER JOIN "
        Sql &= "   EST_NF_SERIE AS S ON S.CD_NF_SERIE = N.CD_NF_SERIE AND N.CD_EMP = S.CD_EMP  "
        Sql &= "   INNER JOIN GLB_MOV_OP ON N.CD_NT_MOV = GLB_MOV_OP.CD_MOV_OP  "
        Sql &= "   INNER JOIN GLB_NT_OP ON I.CD_NT_OP = GLB_NT_OP.CD_NT_OP  "
        Sql &= "   INNER JOIN PRC_FILIAL P ON N.CD_EMP = P.CD_EMP AND  N.CD_FILIAL =  P.CD_FILIAL "
        Sql &= "   AND GLB_MOV_OP.TP_MOV NOT IN (32,45,46,47)  "
        Sql &= "   AND GLB_MOV_OP.FLAG_NAO_GERAR_ARQ_SPED = 0   "
        Sql &= "   LEFT JOIN PDV_VD_EST_NF_SAI ON "
        Sql &= "   N.CD_EMP = PDV_VD_EST_NF_SAI.CD_EMP "
        Sql &= "   AND N.CD_FILIAL = PDV_VD_EST_NF_SAI.CD_FILIAL "
        Sql &= "   AND N.CD_NF = PDV_VD_EST_NF_SAI.CD_NF "
        Sql &= "   LEFT JOIN CST_PIS_COFINS ON  I.CST_PIS = CST_PIS_COFINS.CD_CST  "
        Sql &= "  WHERE   N.CD_EMP = 1 AND  N.CD_FILIAL    IN ( " & CodFil & ")"
        Sql &= "   AND N.DT_EMI_NF BETWEEN " & Retorna_Data(MSK_DT_INI.Text, "MM/dd/yyyy") & " And " & Retorna_Data(MSK_DT_FIM.Text, "MM/dd/yyyy")
        Sql &= "   AND FLAG_LC_224_2025 =  1 " ''''--LEI COMPLEMENTAR 224 DE 2025
        Sql &= "   AND NOT EXISTS ( SELECT VAL.CD_INU FROM EST_NF_NFE_INU_VALIDADA VAL INNER JOIN  "
        Sql &= "   EST_NF_NFE_INU INU ON VAL.CD_INU = INU.CD_INU "
        Sql &= "    WHERE N.CD_EMP = INU.CD_EMP "
        Sql &= "   AND N.CD_FILIAL = INU.CD_FILIAL  "
        Sql &= "   AND N.NF_NF = INU.NR_NF  AND S.CD_EMP = INU.CD_EMP   "
        Sql &= "   AND S.CD_NF_SERIE  = INU.CD_NF_SERIE ) "
        Coob = New Registros.RegM001
        If RetornaRegistro(Rs, Sql, 0) Then
            Coob.IND_MOV = 0
            ' With movement, M records are built once for all selected branches together, from
            ' CodFil. The order is M100–M500, M200, M400, M600, M800.
            Call RegistrosM100_M500(CodFil, Date.Parse(MSK_DT_INI.Text), Date.Parse(MSK_DT_FIM.Text)) '---AQUI OK
            Call RegistroM200(CodFil, Date.Parse(MSK_DT_INI.Text), Date.Parse(MSK_DT_FIM.Text))
            Call RegistroM400(CodFil, Date.Parse(MSK_DT_INI.Text), Date.Parse(MSK_DT_FIM.Text))
            Call RegistroM600(CodFil, Date.Parse(MSK_DT_INI.Text), Date.Parse(MSK_DT_FIM.Text))
            Call RegistroM800(CodFil, Date.Parse(MSK_DT_INI.Text), Date.Parse(MSK_DT_FIM.Text))
        Else
            Coob.IND_MOV = 1
        End If
        ' M001 and an M990 with QTD_LIN_M 0 go on the current RegSped, which is written along with
        ' ContadorM200.
        RegSped.M001 = Coob

        Coob = New Registros.RegM990
        With Coob
            .QTD_LIN_M = 0
        End With
        RegSped.M990 = Coob

        Call Sped.GerarArquivoTexto_Bloco_M(RegSped, ContadorM200)

        RegSped = Nothing
        '____________________________________________________________ BLOCO 1 E 9  ''''''''''''''''''
        '/* Bloco 1 */
        RegSped = New Escrituracao_PisCofins_Digital()
        Coob = New Registros.Reg1001
        ' Block 1 IND_MOV is 0 when the start month has a positive PIS or COFINS credit balance
        ' for company 1, and 1 otherwise.
        Sql = " SELECT CD_EMP "
        Sql &= "    FROM  CTB_APURA_PIS_COFINS_SALDO_CRED "
        Sql &= "   WHERE   CD_EMP = 1 "
        ' Month and year are cut from the Retorna_Data text at positions 2 and 8. With an
        ' MM/dd/yyyy layout these line up only if one character comes before the date in the
        ' returned text.
        Sql &= "   AND MES_APURAC = " & Mid(Retorna_Data(MSK_DT_INI.Text, "MM/dd/yyyy"), 2, 2)
        Sql &= "   AND ANO_APURAC = " & Mid(Retorna_Data(MSK_DT_INI.Text, "MM/dd/yyyy"), 8, 4)
        Sql &= "   AND (SALDO_CREDITO_PIS > 0  OR SALDO_CREDITO_COFINS  > 0) "
        If RetornaRegistro(Rs, Sql, 0) Then
            Coob.IND_MOV = 0
        Else
            Coob.IND_MOV = 1
        End If
        RegSped.R1001 = Coob
        Coob = New Registros.Reg1990
        With Coob
            .QTD_LIN_1 = 0
        End With
        RegSped.R1990 = Coob

        ' Registers 1100 and 1500 are built for the selected economic group, and their counters go
        ' to the block 1 writer.
        Call Registro1100(CInt(LST_GRP_ECON.SelectedValue), Date.Parse(MSK_DT_INI.Text), Date.Parse(MSK_DT_FIM.Text))
        Call Registro1500(CInt(LST_GRP_ECON.SelectedValue), Date.Parse(MSK_DT_INI.Text), Date.Parse(MSK_DT_FIM.Text))

        Call Sped.GerarArquivoTexto_Bloco_1(RegSped, Contador1100, Contador1500)

        '/* Bloco 9 */
        RegSped = New Escrituracao_PisCofins_Digital()
        ' For block 9, Finalizadoras and ValorContador(1, 1) prepare the data before the Bloco_9
        ' writer runs. Every writer call has to come before arquivo.Close.
        Call Finalizadoras()
        Call ValorContador(1, 1)
        Call Sped.GerarArquivoTexto_Bloco_9(RegSped, , 1, 0)
        RegSped = Nothing

        arquivo.Close()

        MsgDisplay2("Consulta Filiais concluída.")
        ' ValorContador(0, 0) runs after the file has been closed.
        Call ValorContador(0, 0)
        MsgDisplay2("Arquivo gerado com sucesso.")
        ' The path shown is rebuilt from NomeFilial in lower case, plus the start month in two
        ' digits and the year in four.
        MsgDisplay("Local do arquivo: C:\SpedPisCofins\SpedContribuicoes_" + LCase(NomeFilial) & "_" & Date.Parse(MSK_DT_INI.Text).Month.ToString("00") & "_" & Date.Parse(MSK_DT_INI.Text).Year.ToString("0000") & ".txt")

        Cronometro.Stop()
        Me.Enabled = True

    End Sub
    ''' <summary>
    ''' End stops the whole application immediately, not just this form.
    ''' </summary>
    Private Sub CMD_SAIR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CMD_SAIR.Click
        End
    End Sub
    ''' <summary>
    ''' Both handlers enable TXT_RECBIBO for any type except index 0. Only the selection-change
    ''' handler also clears the text when the type goes back to 0.
    ''' </summary>
    Private Sub CBO_TP_ESCRT_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles CBO_TP_ESCRT.LostFocus
        If CBO_TP_ESCRT.SelectedIndex <> 0 Then
            TXT_RECBIBO.Enabled = True
        Else
            TXT_RECBIBO.Enabled = False
        End If
    End Sub
    Private Sub CBO_TP_ESCRT_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CBO_TP_ESCRT.SelectedIndexChanged
        If CBO_TP_ESCRT.SelectedIndex <> 0 Then
            TXT_RECBIBO.Enabled = True
        Else
            TXT_RECBIBO.Enabled = False
            TXT_RECBIBO.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Enter and GotFocus both select the whole date, so typing replaces it.
    ''' </summary>
    Private Sub MSK_DT_INI_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MSK_DT_INI.Enter
        MSK_DT_INI.SelectAll()
    End Sub

    Private Sub MSK_DT_INI_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MSK_DT_INI.GotFocus
        MSK_DT_INI.SelectAll()
    End Sub

    ''' <summary>
    ''' A valid start date resets the end date to the last day of the same month and rewrites the
    ''' start as dd/MM/yyyy. For example, a start in month 04 gives an end of "30/04/" plus the
    ''' year. Invalid text is left for Validadados to reject.
    ''' </summary>
    Private Sub MSK_DT_INI_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MSK_DT_INI.LostFocus
        If IsDate(MSK_DT_INI.Text) Then
            MSK_DT_FIM.Text = (Date.DaysInMonth(Year(MSK_DT_INI.Text), Month(MSK_DT_INI.Text))).ToString("00") + "/" + Date.Parse(MSK_DT_INI.Text).ToString("MM/yyyy")
            MSK_DT_INI.Text = Date.Parse(MSK_DT_INI.Text).ToString("dd/MM/yyyy")
        End If
    End Sub

    Private Sub MSK_DT_FIM_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MSK_DT_FIM.Enter
        MSK_DT_FIM.SelectAll()
    End Sub

    Private Sub MSK_DT_FIM_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MSK_DT_FIM.GotFocus
        MSK_DT_FIM.SelectAll()
    End Sub

    ''' <summary>
    ''' Normalises a valid end date to dd/MM/yyyy. The end may still be edited to a day other than
    ''' the month's last.
    ''' </summary>
    Private Sub MSK_DT_FIM_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MSK_DT_FIM.LostFocus
        If IsDate(MSK_DT_FIM.Text) Then
            MSK_DT_FIM.Text = Date.Parse(MSK_DT_FIM.Text).ToString("dd/MM/yyyy")
        End If
    End Sub

    ''' <summary>
    ''' Returns False unless every check passes, because the function value stays False when GoTo
    ''' Saida skips the assignment. With CBO_TP_ESCRT at index 1 the receipt must be present and
    ''' exactly 41 characters long, and both dates must parse. The start is not compared with the
    ''' end.
    ''' </summary>
    Public Function Validadados() As Boolean
        If CBO_TP_ESCRT.SelectedIndex = 1 Then
            If TXT_RECBIBO.Text = "" Then
                Call Critica("Dados do Recibo anterior não informado") : GoTo Saida
            End If
            If TXT_RECBIBO.Text.Length <> 41 Then
                Call Critica("Dados do Recibo anterior devem ser de 41 caracteres") : GoTo Saida
            End If
        End If
        If (Not IsDate(MSK_DT_INI.Text)) Then
            Call Critica("Data Inicial não é uma data válida") : GoTo Saida
        End If
        If (Not IsDate(MSK_DT_FIM.Text)) Then
            Call Critica("Data Final não é uma data válida") : GoTo Saida
        End If
        Validadados = True
Saida:
    End Function
    Public Sub nada()
        Dim sc As New System.Net.Mail.SmtpClient()
        Dim mymessage As New System.Net.Mail.MailMessage()
        sc.Credentials = New System.Net.NetworkCredential("username@gmail.com", "password") ''PLEASE ENTER  A VALID  email id and password
        sc.Port = 587
        sc.Host = "smtp.gmail.com"
        mymessage = New System.Net.Mail.MailMessage()
        mymessage.From = New System.Net.Mail.MailAddress("YOURusername@gmail.com") ''PLEASE ENTER   
        mymessage.To.Add("TOADDRESS") ''PLEASE ENTER  
        mymessage.Subject = "Test Mail"
        mymessage.Body = "This is for testing SMTP mail from GMAIL"
        sc.Send(mymessage)

        MsgBox("mail send")

        Dim mail As MailMessage = New MailMessage
        Dim client As New SmtpClient
        With mail
            .From = New System.Net.Mail.MailAddress("De", "Nome Display", System.Text.Encoding.UTF8)
            .To.Add(New System.Net.Mail.MailAddress("Para", "Nome Display", System.Text.Encoding.UTF8))
            .Subject = Trim("Assunto")
            .Body = Trim("Corpo")
            .BodyEncoding = System.Text.Encoding.UTF8
            ''Adicione Cco se necessário
            .CC.Add(New System.Net.Mail.MailAddress("CC"))
            .SubjectEncoding = System.Text.Encoding.UTF8
            .Attachments.Add(New System.Net.Mail.Attachment("Path Arquivos"))
            .Priority = System.Net.Mail.MailPriority.High
            .Headers.Add("Disposition-Notification-To", "<someaddress@mydomain.com>")
        End With
        ''Informações SMTP
        With client
            .Host = "Servidor"
            .Port = CInt("Porta")
            .Credentials = New System.Net.NetworkCredential("Usuario", "Senha")
        End With
        client.Send(mail)
        Console.WriteLine("Successfully sent email message" & vbCrLf)
    End Sub
    ''' <summary>
    ''' Reloads the branch list and the rates for the newly selected group. SelectedValue is
    ''' converted to text for CarregaListaFilial.
    ''' </summary>
    Private Sub LST_GRP_ECON_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LST_GRP_ECON.SelectedIndexChanged
        CarregaListaFilial(LST_GRP_ECON.SelectedValue)
    End Sub

    ''' <summary>
    ''' Marks or unmarks every branch in LST_FILIAIS through Marca_Desmarca_Listas, following the
    ''' check box.
    ''' </summary>
    Private Sub CHK_GRP_ECON_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHK_GRP_ECON.CheckedChanged
        Marca_Desmarca_Listas(LST_FILIAIS, CHK_GRP_ECON.Checked)
    End Sub

    ''' <summary>
    ''' Shows the elapsed time as hh:mm:ss only while the stopwatch runs, so after a stop the label
    ''' keeps the final time.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If Cronometro.IsRunning Then
            Dim ts As TimeSpan = Cronometro.Elapsed
            LBL_TEMPO.Text = String.Format("Tempo de processamento: {0:00}:{1:00}:{2:00}", ts.Hours, ts.Minutes, ts.Seconds)
        End If
    End Sub

    Private Sub CMD_GERAR_TabStopChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CMD_GERAR.TabStopChanged

    End Sub
End Class
End Namespace
