Imports PisCofins.PisCofins
Namespace Global.PisCofins
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM_PISCOFINS
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FRM_PISCOFINS))
        Me.CBO_TP_ESCRT = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.CBO_NAT_PES = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.CBO_ATIV = New System.Windows.Forms.ComboBox()
        Me.TXT_RECBIBO = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.CMD_GERAR = New System.Windows.Forms.Button()
        Me.CMD_SAIR = New System.Windows.Forms.Button()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.CBO_APROP_CRED = New System.Windows.Forms.ComboBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.CBO_TP_CONTRIB = New System.Windows.Forms.ComboBox()
        Me.MSK_DT_INI = New System.Windows.Forms.MaskedTextBox()
        Me.MSK_DT_FIM = New System.Windows.Forms.MaskedTextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.LBL_MSG = New System.Windows.Forms.Label()
        Me.LST_GRP_ECON = New System.Windows.Forms.ListBox()
        Me.CHK_GRP_ECON = New System.Windows.Forms.CheckBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.LST_FILIAIS = New System.Windows.Forms.ListBox()
        Me.Pb_Bar = New System.Windows.Forms.ProgressBar()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LBL_FILIAL = New System.Windows.Forms.Label()
        Me.LBL_TEMPO = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.CHK_CONS_FINAL_NFCE = New System.Windows.Forms.CheckBox()
        Me.CHK_CONSOLID_SAI = New System.Windows.Forms.CheckBox()
        Me.LBL_ALIQ_PIS = New System.Windows.Forms.Label()
        Me.LBL_ALIQ_COFINS = New System.Windows.Forms.Label()
        Me.CHK_SAT_RETIRA = New System.Windows.Forms.CheckBox()
        Me.CHK_SAT_INCLUI = New System.Windows.Forms.CheckBox()
        Me.CHK_FORA_PRAZO = New System.Windows.Forms.CheckBox()
        Me.CHK_CONSOLID_ENT = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'CBO_TP_ESCRT
        '
        Me.CBO_TP_ESCRT.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBO_TP_ESCRT.FormattingEnabled = True
        Me.CBO_TP_ESCRT.Items.AddRange(New Object() {"0 - Original", "1 - Retificadora"})
        Me.CBO_TP_ESCRT.Location = New System.Drawing.Point(328, 26)
        Me.CBO_TP_ESCRT.Name = "CBO_TP_ESCRT"
        Me.CBO_TP_ESCRT.Size = New System.Drawing.Size(242, 21)
        Me.CBO_TP_ESCRT.TabIndex = 1
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(325, 10)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(107, 13)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Tipo de escrituração:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(576, 93)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(143, 13)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "Natureza da pessoa jurídica:"
        '
        'CBO_NAT_PES
        '
        Me.CBO_NAT_PES.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBO_NAT_PES.DropDownWidth = 400
        Me.CBO_NAT_PES.FormattingEnabled = True
        Me.CBO_NAT_PES.Items.AddRange(New Object() {"00 – Sociedade empresária em geral", "01 – Sociedade cooperativa", "02 – Entidade sujeita ao PIS/Pasep exclusivamente com base na Folha de Salários", "03 - Pessoa jurídica em geral participante de SCP como sócia ostensiva", "04 – Sociedade cooperativa participante de SCP como sócia ostensiva", "05 – Sociedade em Conta de Participação - SCP"})
        Me.CBO_NAT_PES.Location = New System.Drawing.Point(579, 112)
        Me.CBO_NAT_PES.Name = "CBO_NAT_PES"
        Me.CBO_NAT_PES.Size = New System.Drawing.Size(291, 21)
        Me.CBO_NAT_PES.TabIndex = 4
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(325, 51)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(126, 13)
        Me.Label6.TabIndex = 12
        Me.Label6.Text = "Atividade preponderante:"
        '
        'CBO_ATIV
        '
        Me.CBO_ATIV.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBO_ATIV.FormattingEnabled = True
        Me.CBO_ATIV.Items.AddRange(New Object() {"0 – Industrial ou equiparado a industrial", "1 – Prestador de serviços", "2 - Atividade de comércio", "3 – Atividade financeira", "4 – Atividade imobiliária", "9 – Outros"})
        Me.CBO_ATIV.Location = New System.Drawing.Point(329, 66)
        Me.CBO_ATIV.Name = "CBO_ATIV"
        Me.CBO_ATIV.Size = New System.Drawing.Size(241, 21)
        Me.CBO_ATIV.TabIndex = 5
        '
        'TXT_RECBIBO
        '
        Me.TXT_RECBIBO.Enabled = False
        Me.TXT_RECBIBO.Location = New System.Drawing.Point(578, 26)
        Me.TXT_RECBIBO.MaxLength = 41
        Me.TXT_RECBIBO.Name = "TXT_RECBIBO"
        Me.TXT_RECBIBO.Size = New System.Drawing.Size(294, 20)
        Me.TXT_RECBIBO.TabIndex = 2
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(576, 10)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(83, 13)
        Me.Label7.TabIndex = 14
        Me.Label7.Text = "Recibo Anterior:"
        '
        'CMD_GERAR
        '
        Me.CMD_GERAR.Location = New System.Drawing.Point(579, 164)
        Me.CMD_GERAR.Name = "CMD_GERAR"
        Me.CMD_GERAR.Size = New System.Drawing.Size(130, 23)
        Me.CMD_GERAR.TabIndex = 11
        Me.CMD_GERAR.Text = "Gerar"
        Me.CMD_GERAR.UseVisualStyleBackColor = True
        '
        'CMD_SAIR
        '
        Me.CMD_SAIR.Location = New System.Drawing.Point(740, 165)
        Me.CMD_SAIR.Name = "CMD_SAIR"
        Me.CMD_SAIR.Size = New System.Drawing.Size(130, 23)
        Me.CMD_SAIR.TabIndex = 12
        Me.CMD_SAIR.Text = "Sair"
        Me.CMD_SAIR.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(328, 95)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(175, 13)
        Me.Label9.TabIndex = 21
        Me.Label9.Text = "Método de apropriação de créditos:"
        '
        'CBO_APROP_CRED
        '
        Me.CBO_APROP_CRED.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBO_APROP_CRED.FormattingEnabled = True
        Me.CBO_APROP_CRED.Items.AddRange(New Object() {"1 – Método de Apropriação Direta", "2 – Método de Rateio Proporcional (Receita Bruta)"})
        Me.CBO_APROP_CRED.Location = New System.Drawing.Point(328, 112)
        Me.CBO_APROP_CRED.Name = "CBO_APROP_CRED"
        Me.CBO_APROP_CRED.Size = New System.Drawing.Size(242, 21)
        Me.CBO_APROP_CRED.TabIndex = 7
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(576, 51)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(111, 13)
        Me.Label10.TabIndex = 23
        Me.Label10.Text = "Tipo de Contribuição.:"
        '
        'CBO_TP_CONTRIB
        '
        Me.CBO_TP_CONTRIB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBO_TP_CONTRIB.DropDownWidth = 550
        Me.CBO_TP_CONTRIB.FormattingEnabled = True
        Me.CBO_TP_CONTRIB.Items.AddRange(New Object() {"1 – Apuração da Contribuição Exclusivamente a Alíquota Básica", "2 – Apuração da Contribuição a Alíquotas Específicas (Diferenciadas e/ou por Unidade" & _
                    " de Medida de Produto)"})
        Me.CBO_TP_CONTRIB.Location = New System.Drawing.Point(579, 66)
        Me.CBO_TP_CONTRIB.Name = "CBO_TP_CONTRIB"
        Me.CBO_TP_CONTRIB.Size = New System.Drawing.Size(291, 21)
        Me.CBO_TP_CONTRIB.TabIndex = 8
        '
        'MSK_DT_INI
        '
        Me.MSK_DT_INI.Location = New System.Drawing.Point(329, 167)
        Me.MSK_DT_INI.Mask = "00/00/0000"
        Me.MSK_DT_INI.Name = "MSK_DT_INI"
        Me.MSK_DT_INI.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
        Me.MSK_DT_INI.Size = New System.Drawing.Size(100, 20)
        Me.MSK_DT_INI.TabIndex = 9
        Me.MSK_DT_INI.ValidatingType = GetType(Date)
        '
        'MSK_DT_FIM
        '
        Me.MSK_DT_FIM.Location = New System.Drawing.Point(444, 166)
        Me.MSK_DT_FIM.Mask = "00/00/0000"
        Me.MSK_DT_FIM.Name = "MSK_DT_FIM"
        Me.MSK_DT_FIM.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
        Me.MSK_DT_FIM.Size = New System.Drawing.Size(100, 20)
        Me.MSK_DT_FIM.TabIndex = 10
        Me.MSK_DT_FIM.ValidatingType = GetType(Date)
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(326, 151)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(63, 13)
        Me.Label11.TabIndex = 27
        Me.Label11.Text = "Data Inicial:"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(441, 151)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(58, 13)
        Me.Label12.TabIndex = 28
        Me.Label12.Text = "Data Final:"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 365)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(878, 22)
        Me.StatusStrip1.SizingGrip = False
        Me.StatusStrip1.TabIndex = 29
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'LBL_MSG
        '
        Me.LBL_MSG.Location = New System.Drawing.Point(325, 340)
        Me.LBL_MSG.Name = "LBL_MSG"
        Me.LBL_MSG.Size = New System.Drawing.Size(480, 14)
        Me.LBL_MSG.TabIndex = 30
        Me.LBL_MSG.Text = "Sped Contribuições"
        '
        'LST_GRP_ECON
        '
        Me.LST_GRP_ECON.FormattingEnabled = True
        Me.LST_GRP_ECON.Location = New System.Drawing.Point(6, 24)
        Me.LST_GRP_ECON.Name = "LST_GRP_ECON"
        Me.LST_GRP_ECON.Size = New System.Drawing.Size(313, 82)
        Me.LST_GRP_ECON.TabIndex = 33
        '
        'CHK_GRP_ECON
        '
        Me.CHK_GRP_ECON.AutoSize = True
        Me.CHK_GRP_ECON.Location = New System.Drawing.Point(6, 112)
        Me.CHK_GRP_ECON.Name = "CHK_GRP_ECON"
        Me.CHK_GRP_ECON.Size = New System.Drawing.Size(95, 17)
        Me.CHK_GRP_ECON.TabIndex = 34
        Me.CHK_GRP_ECON.Text = "Todas as filiais"
        Me.CHK_GRP_ECON.UseVisualStyleBackColor = True
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(3, 6)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(91, 13)
        Me.Label13.TabIndex = 35
        Me.Label13.Text = "Grupo econômico"
        '
        'LST_FILIAIS
        '
        Me.LST_FILIAIS.FormattingEnabled = True
        Me.LST_FILIAIS.Location = New System.Drawing.Point(6, 129)
        Me.LST_FILIAIS.Name = "LST_FILIAIS"
        Me.LST_FILIAIS.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.LST_FILIAIS.Size = New System.Drawing.Size(313, 238)
        Me.LST_FILIAIS.TabIndex = 36
        '
        'Pb_Bar
        '
        Me.Pb_Bar.Location = New System.Drawing.Point(6, 371)
        Me.Pb_Bar.Name = "Pb_Bar"
        Me.Pb_Bar.Size = New System.Drawing.Size(866, 16)
        Me.Pb_Bar.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        Me.Pb_Bar.TabIndex = 37
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(775, 4)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(97, 13)
        Me.Label1.TabIndex = 38
        Me.Label1.Text = "Versao 4.11.37.05"
        '
        'LBL_FILIAL
        '
        Me.LBL_FILIAL.Location = New System.Drawing.Point(325, 322)
        Me.LBL_FILIAL.Name = "LBL_FILIAL"
        Me.LBL_FILIAL.Size = New System.Drawing.Size(476, 14)
        Me.LBL_FILIAL.TabIndex = 40
        Me.LBL_FILIAL.Text = "Filial"
        '
        'LBL_TEMPO
        '
        Me.LBL_TEMPO.AutoSize = True
        Me.LBL_TEMPO.Location = New System.Drawing.Point(325, 304)
        Me.LBL_TEMPO.Name = "LBL_TEMPO"
        Me.LBL_TEMPO.Size = New System.Drawing.Size(130, 13)
        Me.LBL_TEMPO.TabIndex = 41
        Me.LBL_TEMPO.Text = "Tempo de processamento"
        '
        'Timer1
        '
        Me.Timer1.Interval = 50
        '
        'CHK_CONS_FINAL_NFCE
        '
        Me.CHK_CONS_FINAL_NFCE.AutoSize = True
        Me.CHK_CONS_FINAL_NFCE.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CHK_CONS_FINAL_NFCE.Location = New System.Drawing.Point(329, 237)
        Me.CHK_CONS_FINAL_NFCE.Name = "CHK_CONS_FINAL_NFCE"
        Me.CHK_CONS_FINAL_NFCE.Size = New System.Drawing.Size(375, 17)
        Me.CHK_CONS_FINAL_NFCE.TabIndex = 43
        Me.CHK_CONS_FINAL_NFCE.Text = "Enviar código de Consumidor final para Cliente com CPF inválido na NFC-e"
        Me.CHK_CONS_FINAL_NFCE.UseVisualStyleBackColor = True
        Me.CHK_CONS_FINAL_NFCE.Visible = False
        '
        'CHK_CONSOLID_SAI
        '
        Me.CHK_CONSOLID_SAI.AutoSize = True
        Me.CHK_CONSOLID_SAI.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CHK_CONSOLID_SAI.ForeColor = System.Drawing.Color.DodgerBlue
        Me.CHK_CONSOLID_SAI.Location = New System.Drawing.Point(328, 195)
        Me.CHK_CONSOLID_SAI.Name = "CHK_CONSOLID_SAI"
        Me.CHK_CONSOLID_SAI.Size = New System.Drawing.Size(180, 17)
        Me.CHK_CONSOLID_SAI.TabIndex = 45
        Me.CHK_CONSOLID_SAI.Text = "Consolidar Documentos de Saida"
        Me.CHK_CONSOLID_SAI.UseVisualStyleBackColor = True
        '
        'LBL_ALIQ_PIS
        '
        Me.LBL_ALIQ_PIS.AutoSize = True
        Me.LBL_ALIQ_PIS.Location = New System.Drawing.Point(326, 265)
        Me.LBL_ALIQ_PIS.Name = "LBL_ALIQ_PIS"
        Me.LBL_ALIQ_PIS.Size = New System.Drawing.Size(79, 13)
        Me.LBL_ALIQ_PIS.TabIndex = 46
        Me.LBL_ALIQ_PIS.Text = "Alíquota de Pis"
        '
        'LBL_ALIQ_COFINS
        '
        Me.LBL_ALIQ_COFINS.AutoSize = True
        Me.LBL_ALIQ_COFINS.Location = New System.Drawing.Point(326, 284)
        Me.LBL_ALIQ_COFINS.Name = "LBL_ALIQ_COFINS"
        Me.LBL_ALIQ_COFINS.Size = New System.Drawing.Size(94, 13)
        Me.LBL_ALIQ_COFINS.TabIndex = 47
        Me.LBL_ALIQ_COFINS.Text = "Alíquota de Cofins"
        '
        'CHK_SAT_RETIRA
        '
        Me.CHK_SAT_RETIRA.AutoSize = True
        Me.CHK_SAT_RETIRA.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CHK_SAT_RETIRA.ForeColor = System.Drawing.Color.DodgerBlue
        Me.CHK_SAT_RETIRA.Location = New System.Drawing.Point(740, 195)
        Me.CHK_SAT_RETIRA.Name = "CHK_SAT_RETIRA"
        Me.CHK_SAT_RETIRA.Size = New System.Drawing.Size(108, 17)
        Me.CHK_SAT_RETIRA.TabIndex = 48
        Me.CHK_SAT_RETIRA.Text = "Retira vendas Sat"
        Me.CHK_SAT_RETIRA.UseVisualStyleBackColor = True
        '
        'CHK_SAT_INCLUI
        '
        Me.CHK_SAT_INCLUI.AutoSize = True
        Me.CHK_SAT_INCLUI.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CHK_SAT_INCLUI.ForeColor = System.Drawing.Color.DodgerBlue
        Me.CHK_SAT_INCLUI.Location = New System.Drawing.Point(740, 213)
        Me.CHK_SAT_INCLUI.Name = "CHK_SAT_INCLUI"
        Me.CHK_SAT_INCLUI.Size = New System.Drawing.Size(105, 17)
        Me.CHK_SAT_INCLUI.TabIndex = 49
        Me.CHK_SAT_INCLUI.Text = "Inclui vendas Sat"
        Me.CHK_SAT_INCLUI.UseVisualStyleBackColor = True
        '
        'CHK_FORA_PRAZO
        '
        Me.CHK_FORA_PRAZO.AutoSize = True
        Me.CHK_FORA_PRAZO.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CHK_FORA_PRAZO.ForeColor = System.Drawing.Color.DodgerBlue
        Me.CHK_FORA_PRAZO.Location = New System.Drawing.Point(740, 231)
        Me.CHK_FORA_PRAZO.Name = "CHK_FORA_PRAZO"
        Me.CHK_FORA_PRAZO.Size = New System.Drawing.Size(118, 17)
        Me.CHK_FORA_PRAZO.TabIndex = 50
        Me.CHK_FORA_PRAZO.Text = "Gerar Registro 0900"
        Me.CHK_FORA_PRAZO.UseVisualStyleBackColor = True
        '
        'CHK_CONSOLID_ENT
        '
        Me.CHK_CONSOLID_ENT.AutoSize = True
        Me.CHK_CONSOLID_ENT.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CHK_CONSOLID_ENT.ForeColor = System.Drawing.Color.DodgerBlue
        Me.CHK_CONSOLID_ENT.Location = New System.Drawing.Point(329, 216)
        Me.CHK_CONSOLID_ENT.Name = "CHK_CONSOLID_ENT"
        Me.CHK_CONSOLID_ENT.Size = New System.Drawing.Size(190, 17)
        Me.CHK_CONSOLID_ENT.TabIndex = 51
        Me.CHK_CONSOLID_ENT.Text = "Consolidar Documentos de Entrada"
        Me.CHK_CONSOLID_ENT.UseVisualStyleBackColor = True
        '
        'FRM_PISCOFINS
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(878, 387)
        Me.Controls.Add(Me.CHK_CONSOLID_ENT)
        Me.Controls.Add(Me.CHK_FORA_PRAZO)
        Me.Controls.Add(Me.CHK_SAT_INCLUI)
        Me.Controls.Add(Me.CHK_SAT_RETIRA)
        Me.Controls.Add(Me.LBL_ALIQ_COFINS)
        Me.Controls.Add(Me.LBL_ALIQ_PIS)
        Me.Controls.Add(Me.CHK_CONSOLID_SAI)
        Me.Controls.Add(Me.CHK_CONS_FINAL_NFCE)
        Me.Controls.Add(Me.LBL_TEMPO)
        Me.Controls.Add(Me.LBL_FILIAL)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Pb_Bar)
        Me.Controls.Add(Me.LST_FILIAIS)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.CHK_GRP_ECON)
        Me.Controls.Add(Me.LST_GRP_ECON)
        Me.Controls.Add(Me.LBL_MSG)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MSK_DT_FIM)
        Me.Controls.Add(Me.MSK_DT_INI)
        Me.Controls.Add(Me.CBO_TP_CONTRIB)
        Me.Controls.Add(Me.CBO_APROP_CRED)
        Me.Controls.Add(Me.CMD_SAIR)
        Me.Controls.Add(Me.CMD_GERAR)
        Me.Controls.Add(Me.TXT_RECBIBO)
        Me.Controls.Add(Me.CBO_ATIV)
        Me.Controls.Add(Me.CBO_NAT_PES)
        Me.Controls.Add(Me.CBO_TP_ESCRT)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label4)
        Me.ForeColor = System.Drawing.Color.DodgerBlue
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.Name = "FRM_PISCOFINS"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Gerador SPED - EFD CONTRIBUIÇÕES"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CBO_TP_ESCRT As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents CBO_NAT_PES As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents CBO_ATIV As System.Windows.Forms.ComboBox
    Friend WithEvents TXT_RECBIBO As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents CMD_GERAR As System.Windows.Forms.Button
    Friend WithEvents CMD_SAIR As System.Windows.Forms.Button
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents CBO_APROP_CRED As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents CBO_TP_CONTRIB As System.Windows.Forms.ComboBox
    Friend WithEvents MSK_DT_INI As System.Windows.Forms.MaskedTextBox
    Friend WithEvents MSK_DT_FIM As System.Windows.Forms.MaskedTextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents LBL_MSG As System.Windows.Forms.Label
    Friend WithEvents LST_GRP_ECON As System.Windows.Forms.ListBox
    Friend WithEvents CHK_GRP_ECON As System.Windows.Forms.CheckBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents LST_FILIAIS As System.Windows.Forms.ListBox
    Friend WithEvents Pb_Bar As System.Windows.Forms.ProgressBar
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LBL_FILIAL As System.Windows.Forms.Label
    Friend WithEvents LBL_TEMPO As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents CHK_CONS_FINAL_NFCE As System.Windows.Forms.CheckBox
    Friend WithEvents CHK_CONSOLID_SAI As System.Windows.Forms.CheckBox
    Friend WithEvents LBL_ALIQ_PIS As System.Windows.Forms.Label
    Friend WithEvents LBL_ALIQ_COFINS As System.Windows.Forms.Label
    Friend WithEvents CHK_SAT_RETIRA As System.Windows.Forms.CheckBox
    Friend WithEvents CHK_SAT_INCLUI As System.Windows.Forms.CheckBox
    Friend WithEvents CHK_FORA_PRAZO As System.Windows.Forms.CheckBox
    Friend WithEvents CHK_CONSOLID_ENT As System.Windows.Forms.CheckBox

End Class
End Namespace
