Imports System.Reflection
Imports System.Text.RegularExpressions
Imports Inventor

''' <summary>
''' Inventor's part for the bralano tests, as examples/InventorHost plays it: ALTEREL's settings
''' environment (SettingsEnvironment on the shipped settings themselves, until StartOnCopies), the
''' stand-in application with the project Hubwagen44 of the shipped settings active, the add-in
''' created from its ProgId and activated, and a small saved assembly. Dispose deactivates the
''' add-in, restores the environment and deletes the folder.
''' </summary>
Public Class HostFixture
    Inherits SettingsEnvironment

    ''' <summary>Project folder of Hubwagen44 (type T: home folder under CAD44ROOT), as ALTEREL builds it.</summary>
    Public ReadOnly sWorkspace As String = sRoot & "\home\Hubwagen44\"
    Public ReadOnly oApp As New InventorApplication With {.UserName = "Anna"}   'Vorname in Testat.ini
    Public oAddIn As ApplicationAddInServer

    Public Sub New()
        MyBase.New(True, "bralano-host-")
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

    ''' <summary>Creates the add-in from its ProgId, as Inventor does, and activates it (FirstTime).</summary>
    Public Function Activate() As ApplicationAddInServer
        oAddIn = CreateObject("bralano.StandardAddInServer")
        oAddIn.Activate(New ApplicationAddInSite(oApp), True)
        Return oAddIn
    End Function

    ''' <summary>
    ''' Writes copies of ALTEREL.ini and Testat.ini into the folder (each "Key=Value" of pasSettings
    ''' replacing that line), points CAD44GIni/CAD44UIni at them, activates the add-in (Activate) and
    ''' returns its library instance, the private field cad44instance.
    ''' </summary>
    Public Function StartOnCopies(ParamArray pasSettings() As String) As Global.ALTEREL.ALTEREL
        For Each sVariable As String In {"CAD44GIni", "CAD44UIni"}
            Dim sText As String = IO.File.ReadAllText(System.Environment.GetEnvironmentVariable(sVariable))
            For Each sSetting As String In pasSettings
                sText = Regex.Replace(sText, "(?m)^" & sSetting.Split("="c)(0) & "=[^\r\n]*", sSetting)
            Next
            Dim sCopy As String = Path.Combine(sRoot, sVariable & ".ini")
            IO.File.WriteAllText(sCopy, sText)
            SetEnv(sVariable, sCopy)
        Next
        Activate()
        Return oAddIn.GetType().GetField("cad44instance", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(oAddIn)
    End Function

    ''' <summary>
    ''' The project's appearance library Farben44 (as examples/InventorHost sets it), then part
    ''' Platte.ipt and assembly Platten.iam (two occurrences of the part, a mate between their XY
    ''' planes), both saved in the project folder; the assembly stays active. Dialogs the add-in
    ''' opens on the way are answered.
    ''' </summary>
    Public Function BuildAssembly() As Document
        With oApp.DesignProjectManager.ActiveDesignProject
            .ActiveAppearanceLibrary = .AppearanceLibraries.Add(New AssetLibrary With {.DisplayName = "Farben44", .LibraryFilename = sRoot & "\home\Vorlagen44\Farben44.adsklib"})
        End With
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

    Public Overrides Sub Dispose()
        If oAddIn IsNot Nothing Then oAddIn.Deactivate()
        MyBase.Dispose()
    End Sub

End Class

''' <summary>
''' Base of the test classes that run the add-in's buttons on the fixture's assembly: a HostFixture
''' of their own (disposed with the test), Start and Click.
''' </summary>
Public MustInherit Class AssemblyTests
    Implements IDisposable

    Protected ReadOnly oHost As New HostFixture
    Protected oCad44 As Global.ALTEREL.ALTEREL
    Protected oServer As Object
    Protected oAssembly As Document

    Public Sub Dispose() Implements IDisposable.Dispose
        oHost.Dispose()
    End Sub

    ''' <summary>Starts the add-in on copies of ALTEREL.ini and Testat.ini in the fixture's folder, builds the assembly.</summary>
    Protected Overridable Sub Start()
        oCad44 = oHost.StartOnCopies()
        oServer = oHost.oAddIn
        oAssembly = oHost.BuildAssembly()
    End Sub

    ''' <summary>Runs the button and answers its dialogs (DialogAnswers); returns the texts they showed, whose buttons all lie inside.</summary>
    Protected Function Click(psButton As String, ParamArray pasAnswers() As String) As List(Of String)
        Using oDialogs As New DialogAnswers(pasAnswers)
            oHost.oApp.CommandManager.ControlDefinitions(psButton).Execute()
            Assert.Empty(oDialogs.asButtonsOutside)
            Return oDialogs.asShown
        End Using
    End Function

End Class
