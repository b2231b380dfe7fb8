Imports System.Collections.ObjectModel
Imports System.Runtime.CompilerServices

''' <summary>
''' ALTEREL's settings environment in a folder of its own, sRoot (also CAD44ROOT, with the drive
''' mappings Laufwerke.txt): CAD44GIni/CAD44UIni point at copies of the shipped settings
''' (001_ALTEREL/settings) in sRoot\settings, or with bCopies False at the shipped files themselves;
''' the net/subst stand-ins (then sMorePath) go first on the PATH. SetEnv changes further variables;
''' Dispose restores every variable it changed and deletes the folder.
''' </summary>
Public Class SettingsEnvironment
    Implements IDisposable

    Public ReadOnly sRoot As String
    Public ReadOnly sGeneralIni As String
    Public ReadOnly sUserIni As String
    Private ReadOnly dicSaved As New Dictionary(Of String, String)

    Public Sub New(Optional bCopies As Boolean = True, Optional sPrefix As String = "alterel-", Optional sMorePath As String = "")
        Dim sRepo As String = RepoDir()
        sRoot = Path.Combine(Path.GetTempPath(), sPrefix & Guid.NewGuid().ToString("N"))
        Dim sShipped As String = Path.Combine(sRepo, "001_ALTEREL", "settings")
        Dim sSettings As String = If(bCopies, Path.Combine(sRoot, "settings"), sShipped)
        sGeneralIni = Path.Combine(sSettings, "ALTEREL.ini")
        sUserIni = Path.Combine(sSettings, "Testat.ini")
        Directory.CreateDirectory(sRoot)
        If bCopies Then
            Directory.CreateDirectory(sSettings)
            File.Copy(Path.Combine(sShipped, "ALTEREL.ini"), sGeneralIni)
            File.Copy(Path.Combine(sShipped, "Testat.ini"), sUserIni)
        End If
        File.WriteAllText(Path.Combine(sRoot, "Laufwerke.txt"), "T: \\cad44srv\alterel" & vbLf & "H: T:\home" & vbLf)
        SetEnv("CAD44GIni", sGeneralIni)
        SetEnv("CAD44UIni", sUserIni)
        SetEnv("CAD44ROOT", sRoot)
        SetEnv("DRIVE_MAPPINGS", Path.Combine(sRoot, "Laufwerke.txt"))
        SetEnv("PATH", Path.Combine(sRepo, "stubs", "netuse") & ":" & Path.Combine(sRepo, "stubs", "subst") & ":" & sMorePath & Environment.GetEnvironmentVariable("PATH"))
    End Sub

    ''' <summary>The repository's folder (this file lies two levels below it).</summary>
    Public Shared Function RepoDir(<CallerFilePath> Optional sThisFile As String = "") As String
        Return Path.GetFullPath(Path.Combine(Path.GetDirectoryName(sThisFile), "..", ".."))
    End Function

    Public Sub SetEnv(sName As String, sValue As String)
        If Not dicSaved.ContainsKey(sName) Then dicSaved(sName) = Environment.GetEnvironmentVariable(sName)
        Environment.SetEnvironmentVariable(sName, sValue)
    End Sub

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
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
''' Start of ALTEREL from copies of the shipped settings (SettingsEnvironment) with the folder
''' home\Service44 made. A test may change its copies (sGeneralIni, sUserIni) before it calls Start.
''' </summary>
Public Class ShippedSettings
    Inherits SettingsEnvironment

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(sRoot, "home", "Service44"))
    End Sub

    ''' <summary>New ALTEREL(args, caller): "/addin" as bralano starts it, otherwise as a tool.</summary>
    Public Function Start(Optional bAddin As Boolean = True, Optional sCaller As String = "bralano") As Global.ALTEREL.ALTEREL
        Dim asArgs As String() = If(bAddin, {"/addin"}, New String() {})
        Return New Global.ALTEREL.ALTEREL(New ReadOnlyCollection(Of String)(asArgs), sCaller)
    End Function

End Class

''' <summary>
''' Answers the dialogs a job opens while it runs (a timer on the test's thread): each CAD44MsgBox
''' and each form with tab pages (a check's suggestion dialog) gets the next answer, the text of the
''' button to click, optionally "input=>button" to type into its input field first; "" or no answers
''' left: its accept button. Any other form is closed. asShown keeps a message box's text, a tabbed
''' form's title and per tab "tab: expected values", another form's title; asTitles a message box's
''' title, asButtonsOutside the buttons of a message box that do not lie inside it.
''' </summary>
Public Class DialogAnswers
    Implements IDisposable

    Public ReadOnly asShown As New List(Of String)
    Public ReadOnly asTitles As New List(Of String)
    Public ReadOnly asButtonsOutside As New List(Of String)
    Private ReadOnly qAnswers As Queue(Of String)
    Private ReadOnly oHandled As New HashSet(Of Form)
    Private ReadOnly oTimer As New Timer With {.Interval = 100}

    Public Sub New(ParamArray pasAnswers() As String)
        qAnswers = New Queue(Of String)(pasAnswers)
        AddHandler oTimer.Tick, AddressOf Answer
        oTimer.Start()
    End Sub

    Private Shared Function AllControls(poParent As Control) As IEnumerable(Of Control)
        Return poParent.Controls.Cast(Of Control).SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function

    Private Sub Answer(sender As Object, e As EventArgs)
        For Each oForm As Form In Application.OpenForms.Cast(Of Form).ToList()
            If Not oForm.Visible OrElse Not oHandled.Add(oForm) Then Continue For
            Dim aoTabs As TabPage() = AllControls(oForm).OfType(Of TabPage).ToArray()
            If aoTabs.Length > 0 Then
                asShown.Add(oForm.Text & String.Concat(aoTabs.Select(Function(t) vbLf & t.Text & ": " &
                    String.Join("|", AllControls(t).Where(Function(c) c.Name.StartsWith("Expected") And c.Name <> "ExpectedLabel" And c.Text <> "").Select(Function(c) c.Text)))))
            ElseIf TypeOf oForm Is Global.ALTEREL.CAD44MsgBox Then
                asShown.Add(String.Join("", oForm.Controls.Find("MessageLabel", True).Concat(oForm.Controls.Find("MessageLinkLabel", True)).Where(Function(c) c.Visible).Select(Function(c) c.Text)))
                asTitles.Add(oForm.Text)
                asButtonsOutside.AddRange(AllControls(oForm).OfType(Of Button)().Where(Function(b) b.Visible And (b.Left < 0 Or b.Right > oForm.ClientSize.Width)).Select(Function(b) b.Text))
            Else
                asShown.Add(oForm.Text)
                oForm.Close()
                Continue For
            End If
            Dim sAnswer As String = If(qAnswers.Count > 0, qAnswers.Dequeue(), "")
            Dim oButtons = AllControls(oForm).OfType(Of Button)().Where(Function(b) b.Visible)
            If sAnswer IsNot Nothing AndAlso sAnswer.Contains("=>") Then
                oForm.Controls.Find("InputTextBox", True).First().Text = sAnswer.Substring(0, sAnswer.IndexOf("=>"))
                sAnswer = sAnswer.Substring(sAnswer.IndexOf("=>") + 2)
            End If
            Dim oButton As Button = If(sAnswer = "", CType(oForm.AcceptButton, Button), oButtons.FirstOrDefault(Function(b) b.Text = sAnswer))
            If oButton Is Nothing Then Throw New InvalidOperationException("No button " & sAnswer & " in: " & String.Join(", ", oButtons.Select(Function(b) b.Text)))
            oButton.PerformClick()
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        oTimer.Stop()
        oTimer.Dispose()
    End Sub

End Class
