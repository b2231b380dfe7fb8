Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Starts the stand-in servers once for all communication tests, each on a free port of 127.0.0.1:
''' the home server (stubs/HomeServer: HTTP/WebDAV and FTP on the folder sHomeFolder) and the mail
''' server (stubs/MailServer/start.sh: SMTP with STARTTLS and login, messages in sMailFolder; its
''' certificate goes into the Mono trust store of the test host's HOME). Both are ended at the end.
''' </summary>
Public Class CommServers
    Implements IDisposable

    Public Const csUser As String = "kurs44"
    Public Const csPassword As String = "geheim44"
    Public Const csMailUser As String = "kurs@mail.example"

    ''' <summary>
    ''' Each fixture gets a new GUID-named folder under the temp path, so one run never finds
    ''' another run's server files. Dispose deletes the folder with everything in it.
    ''' </summary>
    Public ReadOnly sRoot As String = Path.Combine(Path.GetTempPath(), "alterel-servers-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly sHomeFolder As String
    Public ReadOnly sMailFolder As String
    Public ReadOnly iHttpPort As Integer
    Public ReadOnly iFtpPort As Integer
    Public ReadOnly iSmtpPort As Integer
    Public ReadOnly iClosedPort As Integer
    Private ReadOnly oHomeServer As Process
    Private ReadOnly oMailServer As Process
    Private ReadOnly sbLog As New Text.StringBuilder()

    ''' <summary>
    ''' Folders and all four ports are fixed before either process starts, because both servers get
    ''' them as arguments. The constructor returns only once the HTTP, FTP and SMTP ports accept
    ''' connections. Nothing is started on iClosedPort, so tests can use it as a port where no
    ''' server listens.
    ''' </summary>
    Public Sub New()
        sHomeFolder = Path.Combine(sRoot, "heimserver")
        sMailFolder = Path.Combine(sRoot, "mailserver")
        Directory.CreateDirectory(sHomeFolder)
        iHttpPort = FreePort()
        iFtpPort = FreePort()
        iSmtpPort = FreePort()
        iClosedPort = FreePort()
        ' Paths are quoted because they may hold spaces. Ports and the credential constants
        ' contain none, so they are passed bare.
        oHomeServer = Start("mono", Quote(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "HomeServer.exe")) & " " & Quote(sHomeFolder) & " " & iHttpPort & " " & iFtpPort & " " & csUser & " " & csPassword)
        oMailServer = Start("bash", Quote(Path.Combine(SettingsEnvironment.RepoDir(), "stubs", "MailServer", "start.sh")) & " " & Quote(sMailFolder) & " " & iSmtpPort & " " & csMailUser & " " & csPassword)
        WaitForPort(iHttpPort, 30)
        WaitForPort(iFtpPort, 30)
        WaitForPort(iSmtpPort, 240)      'beim ersten Mal baut start.sh den Server
    End Sub

    Private Shared Function Quote(s As String) As String
        Return """" & s & """"
    End Function

    ''' <summary>
    ''' Port 0 makes the system pick an unused loopback port. The listener is stopped at once so the
    ''' server process can bind that port itself.
    ''' </summary>
    Private Shared Function FreePort() As Integer
        Dim oListener As New TcpListener(IPAddress.Loopback, 0)
        oListener.Start()
        Dim iPort As Integer = CType(oListener.LocalEndpoint, IPEndPoint).Port
        oListener.Stop()
        Return iPort
    End Function

    Private Function Start(sProgram As String, sArguments As String) As Process
        ' Standard output and error are both redirected and read line by line in the background
        ' into sbLog. That text goes into the TimeoutException when a server's port never opens.
        Dim oInfo As New ProcessStartInfo(sProgram, sArguments) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Dim oProcess As Process = Process.Start(oInfo)
        AddHandler oProcess.OutputDataReceived, Sub(s, e) SyncLockAppend(e.Data)
        AddHandler oProcess.ErrorDataReceived, Sub(s, e) SyncLockAppend(e.Data)
        oProcess.BeginOutputReadLine()
        oProcess.BeginErrorReadLine()
        Return oProcess
    End Function

    Private Sub SyncLockAppend(sLine As String)
        ' The end of a stream arrives as Nothing and is skipped. The lock is needed because output
        ' and error lines can arrive on different threads.
        If sLine Is Nothing Then Return
        SyncLock sbLog
            sbLog.AppendLine(sLine)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Each try opens and closes a TCP connection, and a refused one is retried every 200 ms until
    ''' the deadline. For example, 30 s allows about 150 tries.
    ''' </summary>
    Private Sub WaitForPort(iPort As Integer, iSeconds As Integer)
        Dim dtUntil As DateTime = DateTime.Now.AddSeconds(iSeconds)
        Do
            Try
                Using oClient As New TcpClient()
                    oClient.Connect(IPAddress.Loopback, iPort)
                    Return
                End Using
            Catch ex As SocketException
                If DateTime.Now > dtUntil Then Throw New TimeoutException("Stand-in server on port " & iPort & " did not start:" & vbLf & sbLog.ToString())
                Threading.Thread.Sleep(200)
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' Each process is killed if it is still running and given up to 5 s to exit. Failures are
    ''' ignored so the other process and the folder are still cleaned up.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each oProcess As Process In {oHomeServer, oMailServer}
            Try
                If Not oProcess.HasExited Then oProcess.Kill()
                oProcess.WaitForExit(5000)
            Catch
            End Try
        Next
        Try
            Directory.Delete(sRoot, True)
        Catch
        End Try
    End Sub

End Class

''' <summary>
''' Tests marked Collection("Heimserver") share one CommServers instance, created before the first
''' of them and disposed after the last.
''' </summary>
<CollectionDefinition("Heimserver")>
Public Class HeimserverCollection
    Implements ICollectionFixture(Of CommServers)
End Class
