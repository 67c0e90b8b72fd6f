''' <summary>
''' Tests the advanced scanner settings form against fake sources and the JSON settings file. Each
''' test starts without a saved file and opens the form on a troubleshooting window that is never
''' shown. It then changes choices and checks what Save or Cancel writes and what the next opening
''' shows. When the troubleshooting window becomes visible, the form has handed control back as it
''' closed.
''' </summary>
Public Class AdvancedScannerSettingsTests
    Implements IDisposable

    ''' <summary>
    ''' Never shown by the tests themselves; they expect the settings form to make it visible when
    ''' it closes.
    ''' </summary>
    Private ReadOnly trouble As New frmTroubleshoot()

    ' Two stand-in sources: a scanner and a webcam that offers two resolutions.
    Sub New()
        ' Each subfolder of this random temp folder acts as a source, and the webcam's
        ' resolutions.txt lists the sizes it offers, which the form shows as "640 X 480".
        Dim sources = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(Path.Combine(sources, "A Scanner"))
        Directory.CreateDirectory(Path.Combine(sources, "B Webcam"))
        File.WriteAllLines(Path.Combine(sources, "B Webcam", "resolutions.txt"), {"640x480", "1280x720"})
        Environment.SetEnvironmentVariable("TWAIN_STUB_SOURCES", sources)
        ' Starts every test from the defaults readScannerConfigFile returns when the file is
        ' missing.
        File.Delete(ScannerConfigFile)
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        CloseAll()
    End Sub

    Private Function OpenSettings() As AdvancedScannerSettings
        Dim settings As New AdvancedScannerSettings()
        settings.setForm(trouble)
        settings.Show()
        Return settings
    End Function

    Private Function Combo(ByVal form As Form, ByVal name As String) As ComboBox
        Return Find(Of ComboBox)(form, name)
    End Function

    <Fact>
    Sub SaveWritesTheChoicesAndTheNextOpeningShowsThem()
        Dim settings = OpenSettings()
        Assert.Equal("65%", Combo(settings, "cbxJPEGCompression").SelectedItem)
        Assert.Equal(21, Combo(settings, "cbxJPEGCompression").Items.Count)
        Assert.Equal({"A Scanner", "B Webcam"}, Combo(settings, "comboboxSource").Items.Cast(Of String)())
        Combo(settings, "comboboxSource").SelectedItem = "B Webcam"
        Assert.Equal({"640 X 480", "1280 X 720"}, Combo(settings, "comboboxResolution").Items.Cast(Of String)())
        Combo(settings, "comboboxResolution").SelectedItem = "1280 X 720"
        Combo(settings, "cbxJPEGCompression").SelectedItem = "30%"
        Find(Of CheckBox)(settings, "checkboxPromptEveryScan").Checked = True
        Click(settings, "buttonSave")
        Assert.True(settings.IsDisposed)
        Assert.True(trouble.Visible)

        Dim saved = SessionListForm.readScannerConfigFile()
        ' The stored compression is 100 minus the shown percentage: choosing 30% saves 70, and a
        ' stored 25 later shows as 75%.
        Assert.Equal(70, saved.scannerJpegCompression)
        Assert.Equal("B Webcam", saved.defaultScannerName)
        Assert.Equal("1280 X 720", saved.camResolution)
        Assert.True(saved.promptEveryScan)

        settings = OpenSettings()
        Assert.Equal("30%", Combo(settings, "cbxJPEGCompression").SelectedItem)
        Assert.Equal("B Webcam", Combo(settings, "comboboxSource").SelectedItem)
        Assert.Equal("1280 X 720", Combo(settings, "comboboxResolution").SelectedItem)
        Assert.True(Find(Of CheckBox)(settings, "checkboxPromptEveryScan").Checked)
    End Sub

    <Fact>
    Sub CancelLeavesTheFileAsItWas()
        SessionListForm.writeScannerConfigFile(New ScannerConfig With {.scannerJpegCompression = 25})
        Dim before = File.ReadAllText(ScannerConfigFile)
        Dim settings = OpenSettings()
        Assert.Equal("75%", Combo(settings, "cbxJPEGCompression").SelectedItem)
        Combo(settings, "cbxJPEGCompression").SelectedItem = "0%"
        ' Cancel must bring back the troubleshooting window without touching the file, even after
        ' a choice was changed.
        Click(settings, "buttonCancel")
        Assert.True(trouble.Visible)
        Assert.Equal(before, File.ReadAllText(ScannerConfigFile))
    End Sub

    <Fact>
    Sub ASavedResolutionIsRestoredOnlyWhenTheSourceOffersIt()
        SessionListForm.writeScannerConfigFile(New ScannerConfig With {.defaultScannerName = "B Webcam", .camResolution = "800 X 600"})
        Dim settings = OpenSettings()
        ' 800 X 600 is not among the webcam's resolutions, so nothing is selected, yet Save keeps
        ' the stored value rather than clearing it.
        Assert.Equal(-1, Combo(settings, "comboboxResolution").SelectedIndex)
        Click(settings, "buttonSave")
        Assert.Equal("800 X 600", SessionListForm.readScannerConfigFile().camResolution)
    End Sub
End Class
