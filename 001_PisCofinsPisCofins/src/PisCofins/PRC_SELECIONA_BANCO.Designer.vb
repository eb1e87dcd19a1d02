Imports PisCofins.PisCofins
Namespace Global.PisCofins
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PRC_SELECIONA_BANCO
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
        Me.GridBanco = New System.Windows.Forms.DataGridView()
        Me.Endereco = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.nome_banco = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.usuario = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Senha = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Crypt = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.GridBanco, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GridBanco
        '
        Me.GridBanco.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.GridBanco.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Endereco, Me.nome_banco, Me.usuario, Me.Senha, Me.Crypt})
        Me.GridBanco.Location = New System.Drawing.Point(4, 12)
        Me.GridBanco.Name = "GridBanco"
        Me.GridBanco.Size = New System.Drawing.Size(443, 152)
        Me.GridBanco.TabIndex = 0
        '
        'Endereco
        '
        Me.Endereco.HeaderText = "Endereço do Sevidor"
        Me.Endereco.MaxInputLength = 32900
        Me.Endereco.Name = "Endereco"
        Me.Endereco.Width = 200
        '
        'nome_banco
        '
        Me.nome_banco.HeaderText = "Nome do Banco de Dados"
        Me.nome_banco.Name = "nome_banco"
        Me.nome_banco.Width = 200
        '
        'usuario
        '
        Me.usuario.HeaderText = "usuario"
        Me.usuario.Name = "usuario"
        Me.usuario.Visible = False
        '
        'Senha
        '
        Me.Senha.HeaderText = " Senha"
        Me.Senha.Name = "Senha"
        Me.Senha.Visible = False
        '
        'Crypt
        '
        Me.Crypt.HeaderText = "Crypt"
        Me.Crypt.Name = "Crypt"
        Me.Crypt.Visible = False
        '
        'PRC_SELECIONA_BANCO
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(453, 174)
        Me.Controls.Add(Me.GridBanco)
        Me.Name = "PRC_SELECIONA_BANCO"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Seleciona o banco para conexão"
        CType(Me.GridBanco, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GridBanco As System.Windows.Forms.DataGridView
    Friend WithEvents Endereco As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents nome_banco As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents usuario As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Senha As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Crypt As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
End Namespace
