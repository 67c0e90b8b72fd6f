Imports System.IO
Imports Newtonsoft.Json

Public Class SessionListForm

    ''' <summary>
    ''' Folder that RxConnect, lanbevik and the updater share.
    ''' </summary>
    Shared ReadOnly appPath As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\NORLAVEX\RxConnect\1.0.0.0"
    Shared ReadOnly scannerConfigFile As String = appPath & "\scannerconfig.json"

    ''' <summary>
    ''' Reads the scanner configuration; a file that isn't there yet reads as a new ScannerConfig.
    ''' </summary>
    Public Shared Function readScannerConfigFile() As ScannerConfig
        If Not File.Exists(scannerConfigFile) Then
            Return New ScannerConfig
        End If
        Return JsonConvert.DeserializeObject(Of ScannerConfig)(File.ReadAllText(scannerConfigFile))
    End Function

    Public Shared Sub writeScannerConfigFile(ByVal config As ScannerConfig)
        Directory.CreateDirectory(appPath)
        File.WriteAllText(scannerConfigFile, JsonConvert.SerializeObject(config, Formatting.Indented))
    End Sub

    Private Sub buttonTroubleshoot_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonTroubleshoot.Click
        frmTroubleshoot.Show()
    End Sub
End Class
