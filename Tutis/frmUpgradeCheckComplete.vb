''' <summary>Says that the upgrade check found nothing to offer; its button closes it.</summary>
Public Class frmUpgradeCheckComplete
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Close()
    End Sub
End Class
