' Attaches a cell-click handler to the dgvInputTable grid on the frmConfig form.
Partial Public Class frmConfig
    Inherits Form

    Private Sub dgvInputTable_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvInputTable.CellClick

    End Sub
End Class
