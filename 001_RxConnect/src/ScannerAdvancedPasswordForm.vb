''' <summary>
''' Gates access to the advanced scanner settings behind a password, counting wrong entries and
''' allowing three attempts. The caller passes the troubleshooting form in through SetForm. A
''' correct password opens AdvancedScannerSettings, handing that same form on, and closes this
''' dialog. Cancel, or a third wrong entry, shows the troubleshooting form again and closes this
''' dialog.
''' </summary>
Public Class ScannerAdvancedPasswordForm

    ''' <summary>
    ''' Counts wrong entries for this dialog instance only and is never reset.
    ''' </summary>
    Dim failCount As Integer = 0
    Dim trblShoot As frmTroubleshoot
    ' The password is kept only as its PBKDF2 hash (HMAC-SHA1, 10000 rounds, 20 bytes) with this salt.
    Shared ReadOnly passwordSalt As Byte() = Convert.FromBase64String("OUut0lu1o2bmokCTT9wA9H==")
    Const passwordHash As String = "62QOvRt7QddjhUYtXrhxcJuN0a6="

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Must be called before Cancel or a third failed attempt, because both of those paths call
    ''' Show on the stored form.
    ''' </summary>
    Public Sub SetForm(ByVal form As frmTroubleshoot)
        trblShoot = form
    End Sub

    Private Sub buttonEnter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonEnter.Click
        If textboxPassword.Text Is String.Empty Then
            buttonEnter.Enabled = False
        ElseIf Convert.ToBase64String(New Rfc2898DeriveBytes(textboxPassword.Text, passwordSalt, 10000).GetBytes(20)) = passwordHash Then
            Dim advScanner As AdvancedScannerSettings
            advScanner = New AdvancedScannerSettings()
            advScanner.setForm(trblShoot)
            advScanner.Show()

            Me.Close()
        Else
            failCount += 1
            ' Example: the first miss sets failCount to 1 and the label reads "2 tries left". The
            ' third miss returns to the troubleshooting form with no message.
            If failCount = 3 Then
                trblShoot.Show()
                Me.Close()

            Else
                textboxPassword.Text = ""
                labelFailedPassword.Visible = True
                labelFailedPassword.Text = "Incorrect password, " & 3 - failCount & " tries left."
            End If
        End If
    End Sub

    Private Sub buttonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCancel.Click
        trblShoot.Show()
        Me.Close()
    End Sub

    Private Sub ScannerAdvancedPasswordForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.CenterToScreen()
    End Sub

    Private Sub textboxPassword_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles textboxPassword.TextChanged
        If textboxPassword.Text = String.Empty Then
            buttonEnter.Enabled = False
        Else
            buttonEnter.Enabled = True
        End If
    End Sub

    Private Sub textboxPassword_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles textboxPassword.KeyDown
        ' Pressing Enter runs the same handler, so it counts attempts in exactly the same way as
        ' clicking the button.
        If e.KeyCode = Keys.Return Then
            buttonEnter_Click(sender, e)
        End If
    End Sub
End Class
