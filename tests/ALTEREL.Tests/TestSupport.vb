Imports System.Collections.ObjectModel
Imports System.Runtime.CompilerServices

''' <summary>
''' Start of ALTEREL from copies of the shipped settings (001_ALTEREL/settings) in a folder of its
''' own, which is also CAD44ROOT; the net/subst stand-ins go first on the PATH. A test may change
''' its copies (sGeneralIni, sUserIni) before it calls Start.
''' </summary>
Public Class ShippedSettings
    Implements IDisposable

    Public ReadOnly sRoot As String = Path.Combine(Path.GetTempPath(), "alterel-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly sGeneralIni As String
    Public ReadOnly sUserIni As String
    Private ReadOnly dicSaved As New Dictionary(Of String, String)

    Public Sub New()
        Dim sRepo As String = RepoDir()
        Directory.CreateDirectory(Path.Combine(sRoot, "settings"))
        Directory.CreateDirectory(Path.Combine(sRoot, "home", "Service44"))
        sGeneralIni = Path.Combine(sRoot, "settings", "ALTEREL.ini")
        sUserIni = Path.Combine(sRoot, "settings", "Testat.ini")
        File.Copy(Path.Combine(sRepo, "001_ALTEREL", "settings", "ALTEREL.ini"), sGeneralIni)
        File.Copy(Path.Combine(sRepo, "001_ALTEREL", "settings", "Testat.ini"), sUserIni)
        File.WriteAllText(Path.Combine(sRoot, "Laufwerke.txt"), "T: \\cad44srv\alterel" & vbLf & "H: T:\home" & vbLf)
        SetEnv("CAD44GIni", sGeneralIni)
        SetEnv("CAD44UIni", sUserIni)
        SetEnv("CAD44ROOT", sRoot)
        SetEnv("DRIVE_MAPPINGS", Path.Combine(sRoot, "Laufwerke.txt"))
        SetEnv("PATH", Path.Combine(sRepo, "stubs", "netuse") & ":" & Path.Combine(sRepo, "stubs", "subst") & ":" & Environment.GetEnvironmentVariable("PATH"))
    End Sub

    ''' <summary>New ALTEREL(args, caller): "/addin" as bralano starts it, otherwise as a tool.</summary>
    Public Function Start(Optional bAddin As Boolean = True, Optional sCaller As String = "bralano") As Global.ALTEREL.ALTEREL
        Dim asArgs As String() = If(bAddin, {"/addin"}, New String() {})
        Return New Global.ALTEREL.ALTEREL(New ReadOnlyCollection(Of String)(asArgs), sCaller)
    End Function

    Private Shared Function RepoDir(<CallerFilePath> Optional sThisFile As String = "") As String
        Return Path.GetFullPath(Path.Combine(Path.GetDirectoryName(sThisFile), "..", ".."))
    End Function

    Private Sub SetEnv(sName As String, sValue As String)
        If Not dicSaved.ContainsKey(sName) Then dicSaved(sName) = Environment.GetEnvironmentVariable(sName)
        Environment.SetEnvironmentVariable(sName, sValue)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each kv In dicSaved
            Environment.SetEnvironmentVariable(kv.Key, kv.Value)
        Next
        Try
            Directory.Delete(sRoot, True)
        Catch
        End Try
    End Sub

End Class

''' <summary>
''' Answers the dialogs a job opens while it runs: each CAD44MsgBox gets the next answer (the text
''' of the button to click, optionally "input=>button" to type into its input field first; with no
''' answers left its first button), any other form is closed. The texts shown are kept in asShown.
''' </summary>
Public Class DialogAnswers
    Implements IDisposable

    Public ReadOnly asShown As New List(Of String)
    Private ReadOnly qAnswers As Queue(Of String)
    Private ReadOnly oHandled As New HashSet(Of Form)
    Private ReadOnly oTimer As New Timer With {.Interval = 100}

    Public Sub New(ParamArray pasAnswers() As String)
        qAnswers = New Queue(Of String)(pasAnswers)
        AddHandler oTimer.Tick, AddressOf Answer
        oTimer.Start()
    End Sub

    Private Sub Answer(sender As Object, e As EventArgs)
        For Each oForm As Form In Application.OpenForms.Cast(Of Form).ToList()
            If Not oForm.Visible OrElse Not oHandled.Add(oForm) Then Continue For
            If Not TypeOf oForm Is Global.ALTEREL.CAD44MsgBox Then
                asShown.Add(oForm.Text)
                oForm.Close()
                Continue For
            End If
            asShown.Add(String.Join("", oForm.Controls.Find("MessageLabel", True).Concat(oForm.Controls.Find("MessageLinkLabel", True)).Where(Function(c) c.Visible).Select(Function(c) c.Text)))
            Dim sAnswer As String = If(qAnswers.Count > 0, qAnswers.Dequeue(), Nothing)
            Dim oButtons = oForm.Controls.Find("Button1", True).Concat(oForm.Controls.Find("Button2", True)).Concat(oForm.Controls.Find("Button3", True)).Cast(Of Button)()
            If sAnswer IsNot Nothing AndAlso sAnswer.Contains("=>") Then
                oForm.Controls.Find("InputTextBox", True).First().Text = sAnswer.Substring(0, sAnswer.IndexOf("=>"))
                sAnswer = sAnswer.Substring(sAnswer.IndexOf("=>") + 2)
            End If
            Dim oButton As Button = If(sAnswer Is Nothing, oButtons.First(), oButtons.FirstOrDefault(Function(b) b.Visible AndAlso b.Text = sAnswer))
            If oButton Is Nothing Then Throw New InvalidOperationException("No button " & sAnswer & " in: " & String.Join(", ", oButtons.Where(Function(b) b.Visible).Select(Function(b) b.Text)))
            oButton.PerformClick()
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        oTimer.Stop()
        oTimer.Dispose()
    End Sub

End Class
