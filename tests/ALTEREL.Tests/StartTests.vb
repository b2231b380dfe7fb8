Imports System.Collections.ObjectModel

''' <summary>
''' Start of ALTEREL as the add-in does it (New ALTEREL(args, caller)) from the shipped settings in
''' 001_ALTEREL/settings, with CAD44ROOT in a folder of its own and the net/subst stand-ins on the PATH.
''' </summary>
Public Class StartTests
    Inherits SettingsEnvironment

    Public Sub New()
        MyBase.New(True, "alterel-start-")
    End Sub

    <Fact>
    Public Sub StartsFromShippedSettingsAndReadsThemBack()
        Dim oALTEREL As New Global.ALTEREL.ALTEREL(New ReadOnlyCollection(Of String)({"/addin"}), "bralano")

        Assert.True(oALTEREL.bInitOK)
        Assert.False(oALTEREL.bBralaNoIsInactive)
        Assert.False(oALTEREL.bAdminMode)
        ' Teilnehmer-INI und allgemeine INI
        Assert.Equal("A:07:1:Hubwagen44", oALTEREL.CourseID())
        Assert.Equal("Willkommen im Kurs, Ihre Kurs-ID ist A:07:1:Hubwagen44.", oALTEREL.GetText("Kurs_Willkommen", ""))
        ' Projekttabelle: Typ T liegt im Heimordner unter %CAD44ROOT%
        Assert.Equal(sRoot & "\home\Hubwagen44\", oALTEREL.GetProjectPath("Hubwagen44"))
        Assert.Equal("Hubwagen44", oALTEREL.GetProjectPredecessor("Hubwagen45"))
        Assert.Equal({"Hubwagen.I", "Hubwagen.II"}, oALTEREL.asCertificates)
        Assert.Contains("Geometriefehler", oALTEREL.asCAD44PropertySetItems)
        Assert.Contains("Undirected", oALTEREL.asSolutionTypes)
        ' Netzlaufwerke aus den Stand-ins von subst und net use
        Assert.Equal("t:\home\Hubwagen44", oALTEREL.TranslateSubst("H:\Hubwagen44"))
        ' Gruppen-INI im Gruppenordner angelegt
        Dim sGroupIni As String = Path.Combine(sRoot, "gruppe", "Service44", "Testat.ini")
        Assert.Equal("A:07:1:Hubwagen44", oALTEREL.INI_ReadValue("A:07:Hubwagen44", "Partner1-CourseID", "", sGroupIni))
    End Sub

    <Fact>
    Public Sub StartWithoutUserIniShowsMessageAndStaysInactive()
        SetEnv("CAD44UIni", Path.Combine(sRoot, "fehlt", "Testat.ini"))
        Dim iClosed As Integer = 0
        Dim oTimer As New Timer With {.Interval = 200}
        AddHandler oTimer.Tick, Sub()
                                    For Each oForm As Form In Application.OpenForms.Cast(Of Form).ToList()
                                        iClosed += 1
                                        oForm.Close()
                                    Next
                                End Sub
        oTimer.Start()
        Dim oALTEREL As Global.ALTEREL.ALTEREL
        Try
            oALTEREL = New Global.ALTEREL.ALTEREL(New ReadOnlyCollection(Of String)({"/addin"}), "bralano")
        Finally
            oTimer.Stop()
            oTimer.Dispose()
        End Try

        Assert.True(iClosed > 0)
        Assert.False(oALTEREL.bInitOK)
        Assert.True(oALTEREL.bBralaNoIsInactive)
    End Sub

End Class
