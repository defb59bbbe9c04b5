Public Class frmSelect
    Private Sub lstAozora_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstAozora.DoubleClick
        ' Setting DialogResult closes the modal dialog with OK, just as the Select button does.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub
End Class
