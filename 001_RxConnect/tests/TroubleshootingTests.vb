''' <summary>
''' Tests the path from the main window through troubleshooting to the password form that guards
''' advanced scanner settings. It covers cancel, empty input, the three-try countdown, focus changes
''' and the right password. It also checks that the password's UTF-16 text is absent from the
''' executable.
''' </summary>
Public Class TroubleshootingTests
    Implements IDisposable

    Private ReadOnly trouble As frmTroubleshoot
    Private ReadOnly password As ScannerAdvancedPasswordForm

    ' Main window -> troubleshooting -> password form, as a user clicks through them.
    Sub New()
        ' Every test starts here, with the password form open and the troubleshooting window
        ' hidden behind it.
        Dim main As New SessionListForm()
        main.Show()
        Click(main, "buttonTroubleshoot")
        ' Found while still visible; the next click hides it, and OpenForm would not find it
        ' afterwards.
        trouble = OpenForm(Of frmTroubleshoot)()
        Click(trouble, "buttonAdvancedScannerSettings")
        password = OpenForm(Of ScannerAdvancedPasswordForm)()
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        CloseAll()
    End Sub

    Private Sub TypePassword(ByVal text As String)
        Find(Of TextBox)(password, "textboxPassword").Text = text
        Click(password, "buttonEnter")
    End Sub

    <Fact>
    Sub MainWindowOpensTroubleshootingWhichHidesBehindThePasswordForm()
        Assert.NotNull(password)
        Assert.False(trouble.Visible)
        Click(password, "buttonCancel")
        Assert.True(trouble.Visible)
        Assert.True(password.IsDisposed)
    End Sub

    <Fact>
    Sub EmptyPasswordLeavesEnterDisabled()
        TypePassword("x")
        Find(Of TextBox)(password, "textboxPassword").Text = ""
        Assert.False(Find(Of Button)(password, "buttonEnter").Enabled)
    End Sub

    <Fact>
    Sub WrongPasswordsCountDownThenTheThirdReturnsToTroubleshooting()
        Dim label = Find(Of Label)(password, "labelFailedPassword")
        ' Each wrong entry lowers the count of the three tries; the troubleshooting window stays
        ' hidden until the third.
        TypePassword("wrong")
        Assert.Equal("Incorrect password, 2 tries left.", label.Text)
        TypePassword("wrong")
        Assert.Equal("Incorrect password, 1 tries left.", label.Text)
        Assert.False(trouble.Visible)
        TypePassword("wrong")
        Assert.True(password.IsDisposed)
        Assert.True(trouble.Visible)
    End Sub

    <Fact>
    Sub FocusingThePasswordBoxSubmitsNothing()
        Dim box = Find(Of TextBox)(password, "textboxPassword")
        box.Text = "wro"
        password.ActiveControl = Find(Of Button)(password, "buttonCancel")
        ' Moving focus away and back must neither clear the box nor report a failed attempt.
        password.ActiveControl = box
        Assert.Equal("wro", box.Text)
        Assert.False(Find(Of Label)(password, "labelFailedPassword").Visible)
    End Sub

    <Fact>
    Sub ThePasswordIsNotWrittenInTheProgram()
        ' Latin-1 turns each byte into one character, so the password's UTF-16 bytes can be
        ' searched for as a substring of the file.
        Dim latin1 = Text.Encoding.GetEncoding(28591)
        Dim program = latin1.GetString(File.ReadAllBytes("RxConnect.exe"))
        Assert.DoesNotContain(latin1.GetString(Text.Encoding.Unicode.GetBytes("$_dEEk")), program)
    End Sub

    <Fact>
    Sub RightPasswordOpensAdvancedScannerSettings()
        TypePassword("$_dEEk")
        Assert.True(password.IsDisposed)
        Assert.NotNull(OpenForm(Of AdvancedScannerSettings)())
    End Sub
End Class
