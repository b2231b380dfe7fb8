Imports Inventor

''' <summary>Start of the add-in as Inventor does it: ProgId, Activate, buttons on the ribbon panels.</summary>
Public Class AddInTests
    Implements IDisposable

    Private ReadOnly oHost As New HostFixture

    Public Sub Dispose() Implements IDisposable.Dispose
        oHost.Dispose()
    End Sub

    Private Function PanelButtons(sRibbon As String, sTab As String) As String()
        Dim oPanel As RibbonPanel = oHost.oApp.UserInterfaceManager.Ribbons(sRibbon).RibbonTabs(sTab).RibbonPanels("CAD44Panel")
        Return oPanel.CommandControls.Items.Select(Function(c) c.ControlDefinition.InternalName).ToArray()
    End Function

    <Fact>
    Public Sub ActivatePutsTheParticipantButtonsOnTheirPanelsAndDeactivateLetsThemGo()
        oHost.Activate()

        ' Teilnehmer (kein Admin-Mode): Prüfungen auf Baugruppe und Bauteil, Hilfe auf dem Startregister
        Assert.Equal({"UIRibbonCAD44CA", "UIRibbonCAD44CCO", "UIRibbonCAD44CConstElem", "UIRibbonCAD44CC", "UIRibbonCAD44CF", "UIRibbonCAD44LC", "UIRibbonCAD44RC"},
                     PanelButtons("Assembly", "id_TabInspect"))
        Assert.Equal({"UIRibbonCAD44CConstElem"}, PanelButtons("Part", "id_TabInspect"))
        Assert.Equal({"UIRibbonCAD44HELP"}, PanelButtons("ZeroDoc", "id_GetStarted"))
        Dim sClientId As String = oHost.oApp.UserInterfaceManager.Ribbons("ZeroDoc").RibbonTabs("id_GetStarted").RibbonPanels("CAD44Panel").ClientId
        Assert.Equal("{5232abc7-9eb0-4192-8e61-278de9e5e336}", sClientId.ToLower())
        Assert.Equal(13, oHost.oApp.CommandManager.ControlDefinitions.Items.Where(Function(d) d.ClientId = sClientId).Count())

        ' Der Button ist mit seinem Handler verbunden (die Hilfe zeigt ihre Meldung), nach Deactivate nicht mehr
        Dim oHelp As ControlDefinition = oHost.oApp.CommandManager.ControlDefinitions("UIRibbonCAD44HELP")
        Assert.Equal(1, HostFixture.AnswerDialogs(Sub() oHelp.Execute()))
        oHost.oAddIn.Deactivate()
        oHost.oAddIn = Nothing
        Assert.Equal(0, HostFixture.AnswerDialogs(Sub() oHelp.Execute()))
    End Sub

End Class
