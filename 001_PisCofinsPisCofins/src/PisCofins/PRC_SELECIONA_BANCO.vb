Imports PisCofins.PisCofins
Namespace Global.PisCofins
Public Class PRC_SELECIONA_BANCO
    Private Sub PRC_SELECIONA_BANCO_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

    Private Sub DataGridView1_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles GridBanco.CellContentClick

        IndexVetConexao = e.RowIndex

        Me.Close()


    End Sub
End Class
End Namespace
