Imports System.Runtime.CompilerServices
Imports Inventor

''' <summary>
''' Inventor's part for the bralano tests, as examples/InventorHost plays it: ALTEREL's settings
''' environment (shipped settings, CAD44ROOT in a folder of its own, the net/subst stand-ins on the
''' PATH), the stand-in application with the project Hubwagen44 of the shipped settings active, the
''' add-in created from its ProgId and activated, and a small saved assembly. Dispose deactivates the
''' add-in, restores the environment and deletes the folder.
''' </summary>
Public Class HostFixture
    Implements IDisposable

    Public ReadOnly sRoot As String = Path.Combine(Path.GetTempPath(), "bralano-host-" & Guid.NewGuid().ToString("N"))
    ''' <summary>Project folder of Hubwagen44 (type T: home folder under CAD44ROOT), as ALTEREL builds it.</summary>
    Public ReadOnly sWorkspace As String = sRoot & "\home\Hubwagen44\"
    Public ReadOnly oApp As New InventorApplication With {.UserName = "Anna"}   'Vorname in Testat.ini
    Public oAddIn As ApplicationAddInServer
    Private ReadOnly dicSaved As New Dictionary(Of String, String)

    Public Sub New()
        Dim sRepo As String = RepoDir()
        Directory.CreateDirectory(sRoot)
        IO.File.WriteAllText(Path.Combine(sRoot, "Laufwerke.txt"), "T: \\cad44srv\alterel" & vbLf & "H: T:\home" & vbLf)
        SetEnv("CAD44GIni", Path.Combine(sRepo, "001_ALTEREL", "settings", "ALTEREL.ini"))
        SetEnv("CAD44UIni", Path.Combine(sRepo, "001_ALTEREL", "settings", "Testat.ini"))
        SetEnv("CAD44ROOT", sRoot)
        SetEnv("DRIVE_MAPPINGS", Path.Combine(sRoot, "Laufwerke.txt"))
        SetEnv("PATH", Path.Combine(sRepo, "stubs", "netuse") & ":" & Path.Combine(sRepo, "stubs", "subst") & ":" & System.Environment.GetEnvironmentVariable("PATH"))

        Directory.CreateDirectory(sWorkspace)
        With oApp.DesignProjectManager.ActiveDesignProject
            .Name = "Hubwagen44"
            .FullFileName = sWorkspace & "Hubwagen44.ipj"
            .WorkspacePath = sWorkspace
            .ContentCenterPath = sWorkspace & "I_Inhaltscenterdateien\"
            .TemplatesPath = New DirectoryInfo(sWorkspace & "Vorlagen\").FullName
            .TemplatesPathOverridden = True
            .StylesLibraryAccess = StylesLibraryAccessEnum.kReadWriteStylesLibraryAccess
        End With
    End Sub

    Private Shared Function RepoDir(<CallerFilePath> Optional sThisFile As String = "") As String
        Return Path.GetFullPath(Path.Combine(Path.GetDirectoryName(sThisFile), "..", ".."))
    End Function

    Private Sub SetEnv(sName As String, sValue As String)
        If Not dicSaved.ContainsKey(sName) Then dicSaved(sName) = System.Environment.GetEnvironmentVariable(sName)
        System.Environment.SetEnvironmentVariable(sName, sValue)
    End Sub

    ''' <summary>Creates the add-in from its ProgId, as Inventor does, and activates it (FirstTime).</summary>
    Public Function Activate() As ApplicationAddInServer
        oAddIn = CreateObject("bralano.StandardAddInServer")
        oAddIn.Activate(New ApplicationAddInSite(oApp), True)
        Return oAddIn
    End Function

    ''' <summary>
    ''' Part Platte.ipt and assembly Platten.iam (two occurrences of the part, a mate between their
    ''' XY planes), both saved in the project folder; the assembly stays active. Dialogs the add-in
    ''' opens on the way are answered.
    ''' </summary>
    Public Function BuildAssembly() As Document
        Dim oAssembly As Document = Nothing
        AnswerDialogs(Sub()
                          Dim oPart As Document = oApp.Documents.Add(DocumentTypeEnum.kPartDocumentObject)
                          oPart.FullFileName = sWorkspace & "Platte.ipt"
                          oPart.Save()
                          oAssembly = oApp.Documents.Add(DocumentTypeEnum.kAssemblyDocumentObject)
                          Dim oOne As ComponentOccurrence = oAssembly.ComponentDefinition.Occurrences.Add(New ComponentOccurrence(oPart, "Platte:1") With {.Grounded = True})
                          Dim oTwo As ComponentOccurrence = oAssembly.ComponentDefinition.Occurrences.Add(New ComponentOccurrence(oPart, "Platte:2"))
                          oAssembly.ComponentDefinition.Constraints.Add(New AssemblyConstraint With {
                              .Name = "Passend:1", .IsDefaultName = True, .Type = ObjectTypeEnum.kMateConstraintObject,
                              .OccurrenceOne = oOne, .OccurrenceTwo = oTwo,
                              .EntityOne = New WorkPlane With {.Name = "XY Plane", .ContainingOccurrence = oOne},
                              .EntityTwo = New WorkPlane With {.Name = "XY Plane", .ContainingOccurrence = oTwo},
                              .SolutionType = MateConstraintSolutionTypeEnum.kOpposedSolutionType})
                          oAssembly.FullFileName = sWorkspace & "Platten.iam"
                          oAssembly.Save()
                      End Sub)
        Return oAssembly
    End Function

    ''' <summary>
    ''' Runs paAction and closes every form that is open while it runs (a timer on the calling
    ''' thread, so modal dialogs are answered with Cancel/close); returns the number of forms closed.
    ''' </summary>
    Public Shared Function AnswerDialogs(paAction As Action) As Integer
        Dim iClosed As Integer = 0
        Dim oTimer As New Timer With {.Interval = 200}
        AddHandler oTimer.Tick, Sub()
                                    For Each oForm As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form).ToList()
                                        iClosed += 1
                                        oForm.Close()
                                    Next
                                End Sub
        oTimer.Start()
        Try
            paAction()
        Finally
            oTimer.Stop()
            oTimer.Dispose()
        End Try
        Return iClosed
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If oAddIn IsNot Nothing Then oAddIn.Deactivate()
        For Each kv In dicSaved
            System.Environment.SetEnvironmentVariable(kv.Key, kv.Value)
        Next
        Try
            Directory.Delete(sRoot, True)
        Catch
        End Try
    End Sub

End Class
