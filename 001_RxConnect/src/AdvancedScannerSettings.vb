''' <summary>
''' Lets the user edit scanner settings read from the scanner config file and write them back. On
''' load it fills the compression, source and resolution controls from the stored config and from a
''' TWAIN object created here; Save copies the controls into the same config object and writes it,
''' while Cancel writes nothing. Both buttons reshow the troubleshoot form given through setForm, so
''' setForm must be called before either button is clicked. The TWAIN object stays alive for the
''' source and resolution lists until the form closes, where it is disposed.
''' </summary>
Public Class AdvancedScannerSettings
    Dim jpegCompressionOptions = New Dictionary(Of String, Long)
    Dim currentConfig As ScannerConfig
    Dim trblShoot As frmTroubleshoot
    Dim twain As Dynamsoft.DotNet.TWAIN.DynamicDotNetTwain

    Private Sub AdvancedScannerSettings_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        CenterToScreen()

        ' create a list of JPEG compression options
        currentConfig = SessionListForm.readScannerConfigFile
        ' Steps of 5 from 0 to 100 give 21 entries, each keyed by its label, e.g. "35%" maps to
        ' 35.
        For i As Long = 0 To 100 Step 5
            jpegCompressionOptions.Add(i & "%", i)
        Next
        For Each key In jpegCompressionOptions.Keys
            cbxJPEGCompression.Items.Add(key)
        Next
        ' The stored value is inverted for display: a stored 30 selects "70%". Only multiples of 5
        ' from 0 to 100 match a list entry.
        cbxJPEGCompression.SelectedItem = (100 - currentConfig.scannerJpegCompression) & "%"

        checkboxUnlockFullResolutions.Checked = currentConfig.unlockAllScannerResolutions

        twain = New Dynamsoft.DotNet.TWAIN.DynamicDotNetTwain
        twain.LicenseKeys = "YOUR_DYNAMSOFT_LICENSE_KEY"
        twain.SupportedDeviceType = Dynamsoft.DotNet.TWAIN.Enums.EnumSupportedDeviceType.SDT_ALL

        comboboxSource.Items.Clear()
        For i As Integer = 0 To twain.SourceCount - 1
            comboboxSource.Items.Add(twain.SourceNameItems(i))
        Next
        If comboboxSource.Items.Contains(currentConfig.defaultScannerName) Then
            ' Setting the selection raises comboboxSource_SelectedIndexChanged, which fills the
            ' resolution list; the steps below then clear and refill it.
            comboboxSource.SelectedItem = currentConfig.defaultScannerName
        End If

        comboboxResolution.Items.Clear()
        Dim camResolutionList = twain.ResolutionForCamList
        If camResolutionList.Count Then
            For Each resolution In camResolutionList
                ' Entries read like "1280 X 720", the same text form compared with the stored
                ' camResolution.
                comboboxResolution.Items.Add(resolution.Width & " X " & resolution.Height)
            Next
        End If
        If currentConfig.camResolution IsNot Nothing Then
            If comboboxResolution.Items.Contains(currentConfig.camResolution) Then
                comboboxResolution.SelectedItem = currentConfig.camResolution
            End If
        End If

        checkboxPromptEveryScan.Checked = currentConfig.promptEveryScan
    End Sub

    Sub setForm(form As frmTroubleshoot)
        trblShoot = form
    End Sub

    Private Sub buttonSave_Click(sender As Object, e As EventArgs) Handles buttonSave.Click
        currentConfig.unlockAllScannerResolutions = checkboxUnlockFullResolutions.Checked
        ' Reverses the display inversion: choosing "70%" stores 30.
        currentConfig.scannerJpegCompression = 100 - jpegCompressionOptions(cbxJPEGCompression.SelectedItem)
        If comboboxSource.SelectedIndex <> -1 Then
            ' Reads the name by index, which relies on the combo box keeping the same order as the
            ' source list built on load.
            currentConfig.defaultScannerName = twain.SourceNameItems(comboboxSource.SelectedIndex)
        End If
        If comboboxResolution.SelectedIndex <> -1 Then
            currentConfig.camResolution = comboboxResolution.SelectedItem
        End If
        currentConfig.promptEveryScan = checkboxPromptEveryScan.Checked

        SessionListForm.writeScannerConfigFile(currentConfig)
        trblShoot.Show()
        Me.Close()
    End Sub

    Private Sub buttonCancel_Click(sender As Object, e As EventArgs) Handles buttonCancel.Click
        trblShoot.Show()
        Me.Close()
    End Sub

    Private Sub AdvancedScannerSettings_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        twain.Dispose()
    End Sub

    Private Sub comboboxSource_SelectedIndexChanged(sender As Object, e As EventArgs) Handles comboboxSource.SelectedIndexChanged
        twain.SelectSourceByIndex(comboboxSource.SelectedIndex)
        comboboxResolution.Items.Clear()
        ' Only webcam sources get a resolution list; for other sources the box stays empty and
        ' disabled.
        If twain.GetSourceType(comboboxSource.SelectedIndex) = Dynamsoft.DotNet.TWAIN.Enums.EnumDeviceType.SDT_WEBCAM Then
            comboboxResolution.Enabled = True
            Dim camResolutionList = twain.ResolutionForCamList
            If camResolutionList.Count Then
                For Each resolution In camResolutionList
                    comboboxResolution.Items.Add(resolution.Width & " X " & resolution.Height)
                Next
            End If
        Else
            comboboxResolution.Enabled = False
        End If
    End Sub
End Class
