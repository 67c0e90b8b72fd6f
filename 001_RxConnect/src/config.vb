''' <summary>
''' Pairs a session id and a container id with a display name, and Config holds application-wide
''' settings.
''' </summary>
Public Class ListIdentifier
    Public session As Guid
    Public container As Guid
    Public name As String

    Sub New(ByVal session As Guid, ByVal container As Guid, ByVal name As String)
        Me.session = session
        Me.container = container
        Me.name = name
    End Sub

    ''' <summary>
    ''' Controls that display items through ToString show only the name, not the ids.
    ''' </summary>
    Overrides Function ToString() As String
        Return name
    End Function
End Class

'Configuration for the application
Public Class Config
    ''' <summary>
    ''' Each new Config instance gets its own random id.
    ''' </summary>
    Public installId As Guid = Guid.NewGuid
    Public sessionFiles As New Dictionary(Of Guid, String)
    Public closeWindowsAfterConnect As Boolean = True
End Class
