''' <summary>
''' Shows the advanced-settings password form, passes it this window through SetForm, and hides
''' itself meanwhile.
''' </summary>
Public Class frmTroubleshoot

    Private Sub buttonAdvancedScannerSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonAdvancedScannerSettings.Click
        Dim passwordForm As New ScannerAdvancedPasswordForm()
        passwordForm.SetForm(Me)
        passwordForm.Show()
        Me.Hide()
    End Sub
End Class
