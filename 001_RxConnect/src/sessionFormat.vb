Imports System.IO

''' <summary>
''' OBSOLETE session list, do no use
''' </summary>
Public Class OldSessionList
    ''' <summary>
    ''' List of sessions
    ''' </summary>
    Public Sessionlist As Object = New List(Of OldSession)
End Class

''' <summary>
''' OBSOLETE session
''' </summary>
Public Class OldSession
    Public sessionuser As String
    Public sessionpass As String
    Public sessionhost As String
    Public sessionname As String
End Class

''' <summary>
''' Session container
''' </summary>
Public Class SessionContainer
    ''' <summary>
    ''' Each container gets a fresh id, and sessions is an empty dictionary right after
    ''' construction, never Nothing.
    ''' </summary>
    Sub New()
        id = Guid.NewGuid()
        sessions = New Dictionary(Of Guid, Session)
    End Sub

    ''' <summary>
    ''' Container id
    ''' </summary>
    Public id As Guid
    ''' <summary>
    ''' Location fo session container
    ''' </summary>
    Public location As String 'File where container is stored
    Public sessions As New Dictionary(Of Guid, Session)
End Class

''' <summary>
''' OBSOLETE session file
''' </summary>
Public Class OldSessionContainer
    ''' <summary>
    ''' ID of container
    ''' </summary>
    Public id As Guid
    ''' <summary>
    ''' File location
    ''' </summary>
    Public location As String
    ''' <summary>
    ''' List of sessions
    ''' </summary>
    Public sessions As List(Of Session)
End Class

''' <summary>
''' Session
''' </summary>
Public Class Session
    Public id As Guid
    Public parent As Guid
    Public name As String
    Public host As String
    Public user As String
    Public pass As String
    Public path As String
    Public rsakey As Boolean
    Public rsakeyPath As String
    Public rx30Application As String
    Public rx30Arguments As String
    ''' <summary>
    ''' Kept as text and empty by default, unlike sshPort, which is a number starting at 22.
    ''' </summary>
    Public proxyPort As String
    Public enableProxy As Boolean
    Public backgroundColor As Integer
    Public backgroundColorKey As String
    Public backgroundPattern As Integer
    Public backgroundPatternKey As String
    Public sshPort As Integer
    Public debug As Boolean
    ''' <summary>
    ''' These initializers repeat what the constructor sets. The constructor runs after them and its
    ''' value wins, so keep both in step.
    ''' </summary>
    Public useXWithPutty As Boolean = False
    Public extraOptions As Boolean = False
    Public newFont As Boolean = True
    Public collapseableNavbar As Boolean = False
    Public backgroundImage As Boolean = True
    Public visibleInputboxes As Boolean = False
    Public launchScreenPercent As Integer = 0
    Public launchScreenCorner As Integer = 5

    ''' <summary>
    ''' Every new Session gets its own random id, and the lines below set the values a fresh
    ''' connection starts with.
    ''' </summary>
    Sub New()
        id = Guid.NewGuid()
        name = "Rx30"
        host = "192.168.0.254"
        pass = "rx30"
        user = "rx30"
        path = "/usr/rx30"
        rsakey = False
        rx30Application = "rx30.exe"
        rx30Arguments = ""
        enableProxy = True
        backgroundColor = 60
        backgroundColorKey = "New Look"
        backgroundPattern = 0
        backgroundPatternKey = ""
        sshPort = 22
        proxyPort = ""
        debug = False
        useXWithPutty = False
        extraOptions = False
        newFont = True
        collapseableNavbar = False
        backgroundImage = True
        visibleInputboxes = False
        launchScreenCorner = 5
        launchScreenPercent = 0
    End Sub
End Class
