''' <summary>
''' Configuration of scanner
''' </summary>
Public Class ScannerConfig
    ''' <summary>
    ''' Use default scanner?
    ''' </summary>
    Public useDefaultScanner As Boolean = False
    ''' <summary>
    ''' Name of default scanner
    ''' </summary>
    Public defaultScannerName As String = ""
    ''' <summary>
    ''' Enable all resolutions on scanner
    ''' </summary>
    Public unlockAllScannerResolutions As Boolean = False
    ''' <summary>
    ''' JPEG compression on scanner
    ''' </summary>
    Public scannerJpegCompression As Long = 35
    ''' <summary>
    ''' Resolution of camera on rx30
    ''' </summary>
    Public camResolution As String
    ''' <summary>
    ''' Rotation of camera, as the index of 0, 90, 180 or 270 degrees
    ''' </summary>
    Public camRotation As Integer = 0
    ''' <summary>
    ''' Prompt to for scanner on RealxImage
    ''' </summary>
    Public promptEveryScan As Boolean = False
End Class
