Imports PisCofins.PisCofins
Namespace Global.PisCofins
Public Class PRC_SELECIONA_BANCO
    Private Sub PRC_SELECIONA_BANCO_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

    Private Sub DataGridView1_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles GridBanco.CellContentClick

        ' The header row (-1) and the empty new row are no connection.
        If e.RowIndex < 0 OrElse GridBanco.Rows(e.RowIndex).IsNewRow Then Exit Sub
        ' Stores the clicked row index in IndexVetConexao before closing, so the chosen connection
        ' is still known after the form is gone.
        IndexVetConexao = e.RowIndex

        Me.Close()


    End Sub
End Class
End Namespace
