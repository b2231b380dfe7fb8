' Inventor add-in server for the bralano checks: the constructor builds one ALTEREL instance, and
' every command and message goes through it for texts, identifiers, INI access and dialogs.
' Inventor calls Activate, which defines the command buttons, joins their handlers and the
' document events, and builds the ribbon or classic panel. Deactivate undoes that in reverse.
' Button clicks go to small handlers that pass work on to CheckItems, DrawTightBoundingBox,
' ConvertAll or to dialog and INI code. Shared flags such as bContinue, bCheckAllRunning and
' bConvertFileRunning let a multi-step run stop early or keep its success messages quiet.
Imports Inventor
Imports Microsoft.Win32
Imports System.Collections.ObjectModel
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Windows.Forms

Namespace bralano
    ''' <summary>
    ''' This is the primary AddIn Server class that implements the ApplicationAddInServer interface
    ''' that all Inventor AddIns are required to implement. The communication between Inventor and
    ''' the AddIn is via the methods on this interface.
    ''' </summary>
    <ProgIdAttribute("bralano.StandardAddInServer"),
    GuidAttribute("5232abc7-9eb0-4192-8e61-278de9e5e336")>
    Partial Public Class StandardAddInServer
        Implements Inventor.ApplicationAddInServer

        Private Const ciScoringBase As Integer = 70000
        Private Const ciScoringMax As Integer = 700000
        Private Const ciScoringIncrement As Integer = 100

        Private Const ciScoringOnlyItemEqual = 20000
        Private Const ciScoringNameOfConstraint = 40000

        ''' <summary>
        ''' rlcArgs wraps this list, so the constructor hands "/addin" to ALTEREL as its only
        ''' argument.
        ''' </summary>
        Private alArgs As New List(Of String) From {"/addin"}
        Private cOrigins As New Collection
        ''' <summary>
        ''' This line must stay below alArgs: field initializers run in order, so if it came first
        ''' it would wrap a list that does not exist yet and fail when the object is built.
        ''' </summary>
        Private rlcArgs As New ReadOnlyCollection(Of String)(alArgs)
        Private sGeometryErrors As String = ""
        Private sLastProject As String = ""
        Private sLastContentCenterCopy As String = ""
        Private asSystemConstraints() As String = {"fluchtend", "passend", "winkel", "einfuegen", "tangential", "symmetrie", "bks2bks"}
        ''' <summary>
        ''' CheckAll_OnExecute reads this after each CheckItems step; once it is False, the
        ''' remaining steps are skipped.
        ''' </summary>
        Private bContinue As Boolean = True
        ''' <summary>
        ''' True only while CheckAll_OnExecute is working through its three steps; every path out of
        ''' that method sets it back to False.
        ''' </summary>
        Private bCheckAllRunning As Boolean = False
        Private bActualProjectOK As Boolean = False
        Private bExtendedProjectChecksPassed As Boolean = False
        Private bDoExtendedProjectChecks As Boolean = False
        Private bFirstFile As Boolean = True
        Private bWriteData As Boolean = False
        ''' <summary>
        ''' While True, WriteComponents leaves out its success message, so a run of conversions does
        ''' not stop at each file.
        ''' </summary>
        Private bConvertFileRunning As Boolean = False
        Private iBoundingBoxSketches As Integer = 1

        ''' <summary>
        ''' Every button picture is 16 by 16. The Icon objects are kept next to their IPictureDisp
        ''' forms because the list dialogs use iconLCsmall and iconRCsmall as window icons.
        ''' </summary>
        Private sizeSmall As New Size(16, 16)
        Private iconCCsmall As New Icon(My.Resources.bralanocc, sizeSmall)
        Private smallPictureCC As IPictureDisp = PictureDispConverter.ToIPictureDisp(iconCCsmall)
        Private iconLCsmall As New Icon(My.Resources.bralanolc, sizeSmall)
        Private smallPictureLC As IPictureDisp = PictureDispConverter.ToIPictureDisp(iconLCsmall)
        Private iconRCsmall As New Icon(My.Resources.bralanorc, sizeSmall)
        Private smallPictureRC As IPictureDisp = PictureDispConverter.ToIPictureDisp(iconRCsmall)
        Private iconCConstElemsmall As New Icon(My.Resources.bralanocconstelem, sizeSmall)
        Private smallPictureCConstElem As IPictureDisp = PictureDispConverter.ToIPictureDisp(iconCConstElemsmall)
        Private iconCComponentsmall As New Icon(My.Resources.bralanoccom, sizeSmall)
        Private smallPictureCComponent As IPictureDisp = PictureDispConverter.ToIPictureDisp(iconCComponentsmall)

        ' Inventor application object.
        Private m_inventorApplication As Inventor.Application
        ' ALTEREL-Instanz, die New() anlegt; alle Teile der Klasse erreichen ALTEREL über sie.
        Private cad44instance As ALTEREL.ALTEREL

        ''' <summary>
        ''' The class GUID in braces, set in Activate. Every button definition is registered under
        ''' it.
        ''' </summary>
        Private m_ClientID As String
        ''' <summary>
        ''' Kept so that Deactivate removes the handlers from the same events object that Activate
        ''' joined them to.
        ''' </summary>
        Private m_AppEvents As Inventor.ApplicationEvents
        Private WithEvents uie As UserInputEvents
        Private WithEvents bd1 As ButtonDefinition
        Private WithEvents m_CAD44buttonCheckConstraints As ButtonDefinition
        Private WithEvents m_CAD44buttonWriteConstraints As ButtonDefinition
        Private WithEvents m_CAD44buttonListConstraints As ButtonDefinition
        Private WithEvents m_CAD44buttonRequiredConstraints As ButtonDefinition
        Private WithEvents m_CAD44buttonWriteConstElems As ButtonDefinition
        Private WithEvents m_CAD44buttonCheckFolders As ButtonDefinition
        Private WithEvents m_CAD44buttonCheckComponents As ButtonDefinition
        Private WithEvents m_CAD44buttonWriteComponents As ButtonDefinition
        Private WithEvents m_CAD44buttonBoundingBox As ButtonDefinition
        Private WithEvents m_CAD44buttonHelp As ButtonDefinition

        Public Sub New()
            ' This runs before Activate, so cad44instance, including its bBralaNoIsInactive state,
            ' is ready when Activate reads it.
            cad44instance = New ALTEREL.ALTEREL(rlcArgs, "bralano")
        End Sub

        ''' <summary>
        ''' This property is provided to allow the AddIn to expose an API of its own to other
        ''' programs. This AddIn exposes no API and returns Nothing.
        ''' </summary>
        Public ReadOnly Property Automation() As Object Implements Inventor.ApplicationAddInServer.Automation
            Get
                ' This property is provided to allow the AddIn to expose an API 
                ' of its own to other programs. Typically, this  would be done by
                ' implementing the AddIn's API interface in a class and returning 
                ' that class object through this property.

                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' This function is called by Inventor when the AddIn commands are activated.
        ''' </summary>
        Public Sub ExecuteCommand(commandID As Integer) Implements Inventor.ApplicationAddInServer.ExecuteCommand
            ' Note:this method is now obsolete, you should use the 
            ' ControlDefinition functionality for implementing commands.
        End Sub

        ''' <summary>
        ''' Called by Inventor when it loads the AddIn. Keeps the application and the client id,
        ''' defines the buttons, joins the commands and the document events and, the first time,
        ''' builds the ribbon (or the classic panel bar). While ALTEREL is inactive only Help is
        ''' joined: it is the one handler that reports that state, the others expect an active
        ''' library.
        ''' </summary>
        Public Sub Activate(AddInSiteObject As ApplicationAddInSite, FirstTime As Boolean) Implements Inventor.ApplicationAddInServer.Activate
            m_inventorApplication = AddInSiteObject.Application
            ' Reads the GuidAttribute on this class and adds braces, so "5232abc7-…" becomes
            ' "{5232abc7-…}".
            m_ClientID = "{" & CType(Attribute.GetCustomAttribute(GetType(StandardAddInServer), GetType(GuidAttribute)), GuidAttribute).Value & "}"
            Dim bActive As Boolean = Not cad44instance.bBralaNoIsInactive

            ' Each definition is created whether the add-in is active or not. bActive decides only
            ' whether the click handler is joined, and Help passes True so it always responds.
            m_CAD44buttonCheckAll = NewCAD44Button(cad44instance.csUIRibbonInternalNameCheckAll, "Button_Check_All", "Alles prüfen", "Prüft Komponenten, Konstruktionselemente und Beziehungen", CommandTypesEnum.kQueryOnlyCmdType, Nothing, AddressOf CheckAll_OnExecute, bActive)
            m_CAD44buttonCheckComponents = NewCAD44Button(cad44instance.csUIRibbonInternalNameCheckComponents, "Button_Check_Components", "Komponenten prüfen", "Prüft die Komponenten der Baugruppe", CommandTypesEnum.kQueryOnlyCmdType, smallPictureCComponent, AddressOf CheckComponents_OnExecute, bActive)
            m_CAD44buttonCheckConstElems = NewCAD44Button(cad44instance.csUIRibbonInternalNameCheckConstElems, "Button_Check_ConstElems", "Konstruktionselemente prüfen", "Prüft die Konstruktionselemente", CommandTypesEnum.kQueryOnlyCmdType, smallPictureCConstElem, AddressOf CheckConstElems_OnExecute, bActive)
            m_CAD44buttonCheckConstraints = NewCAD44Button(cad44instance.csUIRibbonInternalNameCheckConstraints, "Button_Check_Constraints", "Beziehungen prüfen", "Prüft die Beziehungen der Baugruppe", CommandTypesEnum.kQueryOnlyCmdType, smallPictureCC, AddressOf CheckConstraints_OnExecute, bActive)
            m_CAD44buttonCheckFolders = NewCAD44Button(cad44instance.csUIRibbonInternalNameCheckFolders, "Button_Check_Folders", "Ordner prüfen", "Prüft, ob alle Dateien zum Projekt gehören", CommandTypesEnum.kQueryOnlyCmdType, Nothing, AddressOf CheckFolders_OnExecute, bActive)
            m_CAD44buttonListConstraints = NewCAD44Button(cad44instance.csUIRibbonInternalNameListConstraints, "Button_List_Constraints", "Beziehungen auflisten", "Liste bestehender Beziehungen", CommandTypesEnum.kQueryOnlyCmdType, smallPictureLC, AddressOf ListConstraints_OnExecute, bActive)
            m_CAD44buttonRequiredConstraints = NewCAD44Button(cad44instance.csUIRibbonInternalNameRequiredConstraints, "Button_Required_Constraints", "Erwartete Beziehungen", "Liste erwarteter Beziehungen", CommandTypesEnum.kQueryOnlyCmdType, smallPictureRC, AddressOf RequiredConstraints_OnExecute, bActive)
            m_CAD44buttonWriteComponents = NewCAD44Button(cad44instance.csUIRibbonInternalNameWriteComponents, "Button_Write_Components", "Komponenten schreiben", "Schreibt die Komponenten als Vorgabe (Admin-Mode)", CommandTypesEnum.kNonShapeEditCmdType, Nothing, AddressOf WriteComponents, bActive)
            m_CAD44buttonWriteConstElems = NewCAD44Button(cad44instance.csUIRibbonInternalNameWriteConstElems, "Button_Write_ConstElems", "Konstruktionselemente schreiben", "Schreibt die Konstruktionselemente als Vorgabe (Admin-Mode)", CommandTypesEnum.kNonShapeEditCmdType, Nothing, AddressOf WriteConstElems, bActive)
            m_CAD44buttonWriteConstraints = NewCAD44Button(cad44instance.csUIRibbonInternalNameWriteConstraints, "Button_Write_Constraints", "Beziehungen schreiben", "Schreibt die Beziehungen als Vorgabe (Admin-Mode)", CommandTypesEnum.kNonShapeEditCmdType, Nothing, AddressOf WriteConstraints, bActive)
            m_CAD44buttonBoundingBox = NewCAD44Button(cad44instance.csUIRibbonInternalNameBoundingBox, "Button_Bounding_Box", "Begrenzungsrahmen", "Zeichnet den engsten Begrenzungsrahmen", CommandTypesEnum.kShapeEditCmdType, Nothing, AddressOf ShowBoundingBox, bActive)
            m_CAD44buttonConvertFiles = NewCAD44Button(cad44instance.csUIRibbonInternalNameConvertFiles, "Button_Convert_Files", "Dateien konvertieren", "Konvertiert die Dateien (Admin-Mode)", CommandTypesEnum.kFileOperationsCmdType, Nothing, AddressOf ConvertFiles, bActive)
            m_CAD44buttonHelp = NewCAD44Button(cad44instance.csUIRibbonInternalNameHelp, "Button_Help", "Hilfe", "Hilfe zum Addin", CommandTypesEnum.kQueryOnlyCmdType, Nothing, AddressOf CAD44Help, True)

            m_AppEvents = m_inventorApplication.ApplicationEvents
            ' Document events are joined only when active, because their handlers depend on an
            ' active library.
            If bActive Then
                AddHandler m_AppEvents.OnSaveDocument, AddressOf m_ApplicationEvents_OnSaveDocument
                AddHandler m_AppEvents.OnNewDocument, AddressOf m_ApplicationEvents_OnNewDocument
                AddHandler m_AppEvents.OnOpenDocument, AddressOf m_ApplicationEvents_OnOpenDocument
                AddHandler m_AppEvents.OnInitializeDocument, AddressOf m_ApplicationEvents_OnInitializeDocument
            End If

            ' Only the first load builds the UI. It chooses ribbon or classic by the current
            ' interface style.
            If FirstTime Then
                If m_inventorApplication.UserInterfaceManager.InterfaceStyle = InterfaceStyleEnum.kRibbonInterface Then
                    CreateOrUpdateRibbonUserInterface()
                Else
                    CreateClassicInterface()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Called by Inventor when it unloads the AddIn: lets go of the commands, the document
        ''' events and the objects Activate kept.
        ''' </summary>
        Public Sub Deactivate() Implements Inventor.ApplicationAddInServer.Deactivate
            ' Each stored action removes one OnExecute join. The list is cleared afterwards so
            ' that a later Activate starts empty and does not remove a handler twice.
            For Each oDetach As Action In aoButtonDetaches
                oDetach()
            Next
            aoButtonDetaches.Clear()
            ' Guards the case where Activate never got as far as reading ApplicationEvents.
            If m_AppEvents IsNot Nothing Then
                RemoveHandler m_AppEvents.OnSaveDocument, AddressOf m_ApplicationEvents_OnSaveDocument
                RemoveHandler m_AppEvents.OnNewDocument, AddressOf m_ApplicationEvents_OnNewDocument
                RemoveHandler m_AppEvents.OnOpenDocument, AddressOf m_ApplicationEvents_OnOpenDocument
                RemoveHandler m_AppEvents.OnInitializeDocument, AddressOf m_ApplicationEvents_OnInitializeDocument
            End If
            m_AppEvents = Nothing
            m_CAD44buttonCheckAll = Nothing
            m_CAD44buttonCheckComponents = Nothing
            m_CAD44buttonCheckConstElems = Nothing
            m_CAD44buttonCheckConstraints = Nothing
            m_CAD44buttonCheckFolders = Nothing
            m_CAD44buttonListConstraints = Nothing
            m_CAD44buttonRequiredConstraints = Nothing
            m_CAD44buttonWriteComponents = Nothing
            m_CAD44buttonWriteConstElems = Nothing
            m_CAD44buttonWriteConstraints = Nothing
            m_CAD44buttonBoundingBox = Nothing
            m_CAD44buttonConvertFiles = Nothing
            m_CAD44buttonHelp = Nothing
            m_inventorApplication = Nothing
            ' Forces a collection and waits for finalizers, so the COM wrappers released just
            ' above are finalized while the add-in unloads rather than at some later time.
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Sub

        ''' <summary>Undoes each OnExecute join of NewCAD44Button; Deactivate runs them.</summary>
        Private aoButtonDetaches As New List(Of Action)

        ''' <summary>
        ''' Defines a button with the client id; the display name and description come from the
        ''' texts (psTextKey, psTextKey & "_Description"). The handler takes no Context, so it is
        ''' joined through a delegate that is kept to take it off again.
        ''' </summary>
        Private Function NewCAD44Button(psInternalName As String, psTextKey As String, psDisplayName As String, psDescription As String, peType As CommandTypesEnum, poPicture As IPictureDisp, poHandler As Action, pbJoin As Boolean) As ButtonDefinition
            Dim sDescription As String = cad44instance.GetText(psTextKey & "_Description", psDescription)
            ' The localized description serves as both tooltip and description, and the one
            ' picture serves as both small and large icon.
            Dim oButton As ButtonDefinition = m_inventorApplication.CommandManager.ControlDefinitions.AddButtonDefinition(cad44instance.GetText(psTextKey, psDisplayName), psInternalName, peType, m_ClientID, sDescription, sDescription, poPicture, poPicture)
            If pbJoin Then
                ' The lambda is kept in a variable because RemoveHandler must get this same
                ' delegate instance; writing a new lambda at removal time would match nothing.
                Dim dOnExecute = Sub(Context As NameValueMap) poHandler()
                AddHandler oButton.OnExecute, dOnExecute
                aoButtonDetaches.Add(Sub() RemoveHandler oButton.OnExecute, dOnExecute)
            End If
            Return oButton
        End Function

        Private Sub CheckAll_OnExecute()
            ' Reset first, so a stop left over from an earlier run does not block this one.
            bContinue = True
            bCheckAllRunning = True

            CheckItems("Component", True)
            If Not bContinue Then
                bCheckAllRunning = False
            Else

                CheckItems("ConstElem", True)
                If Not bContinue Then
                    bCheckAllRunning = False
                Else
                    CheckItems("Constraint", True)
                    bCheckAllRunning = False
                End If
            End If
        End Sub

        ''' <summary>
        ''' The save path runs all three checks unconditionally. It neither reads bContinue nor sets
        ''' bCheckAllRunning, and it passes False where the button path passes True.
        ''' </summary>
        Private Sub CheckAll_OnSave(poDocument As Document, psNewFile As String, psDerivateChar As String)
            CheckItems("Component", poDocument, False, psNewFile, psDerivateChar)
            CheckItems("ConstElem", poDocument, False, psNewFile, psDerivateChar)
            CheckItems("Constraint", poDocument, False, psNewFile, psDerivateChar)

        End Sub

        Private Sub ListConstraints_OnExecute()
            Dim aConstraintIDs(), aConstraintNames() As String
            Dim iConstraintCount As Integer
            Dim i, j As Integer

            cad44instance.sDebugProcedure = "ListConstraints_OnExecute"

            ' Reads the active document late-bound. An empty constraint collection leads to the
            ' message below and no dialog.
            iConstraintCount = m_inventorApplication.ActiveDocument.ComponentDefinition.Constraints.Count
            If iConstraintCount = 0 Then
                cad44instance.CAD44MessageBox(cad44instance.GetText("No_Constraints_Existing", "Es existieren keine Beziehungen", "", "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
            Else
                ' Both arrays are sized for every constraint. Suppressed ones leave empty slots at
                ' the end, and the tab loop never reaches them.
                ReDim aConstraintIDs(iConstraintCount - 1)
                ReDim aConstraintNames(iConstraintCount - 1)
                j = 0
                cad44instance.sDebugPlace = "Get constraints"
                ' j counts the suppressed constraints seen so far, so each unsuppressed one is
                ' packed to index i-1-j. For example, if constraint 1 is suppressed and 2 is not,
                ' then at i=2 j is 1 and the entry goes to slot 0.
                For i = 1 To iConstraintCount
                    If m_inventorApplication.ActiveDocument.ComponentDefinition.Constraints.Item(i).Suppressed Then
                        j = j + 1
                    Else
                        aConstraintIDs(i - 1 - j) = cad44instance.GetConstraintIdentifier(m_inventorApplication.ActiveDocument.ComponentDefinition.Constraints.Item(i), True)
                        aConstraintNames(i - 1 - j) = m_inventorApplication.ActiveDocument.ComponentDefinition.Constraints.Item(i).Name
                    End If
                Next
                Dim aSearchForm As New MatchingConstraintsDialog
                ' Stops at count-1-j. When every constraint is suppressed the bound is -1, no tabs
                ' are made, and the message below reports it.
                For i = 0 To iConstraintCount - 1 - j
                    NewConstraintTab(aSearchForm, aConstraintIDs(i), aConstraintIDs(i), -2, aConstraintNames(i), "")
                Next

                If aSearchForm.ConstraintsTabControl.TabPages.Count = 0 Then
                    cad44instance.CAD44MessageBox(cad44instance.GetText("No_Constraints_Unsuppressed", "Es existieren keine nicht unterdrückten Beziehungen", "", "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
                Else
                    aSearchForm.Icon = iconLCsmall
                    ' This dialog is only a list, not a check run, so the button that cancels a
                    ' run is hidden.
                    aSearchForm.CancelCheckButton.Visible = False
                    aSearchForm.ExitButton.Text = cad44instance.GetText("CloseLabel", "Beenden", "", "", "") ' "Beenden"
                    aSearchForm.CancelCheckButton.Text = cad44instance.GetText("Cancel_Checks", "Durchlauf beenden", "", "", "")
                    aSearchForm.Text = cad44instance.GetText("Title_Constraint_Existing", "Liste bestehender Beziehungen", "", "", "")
                    aSearchForm.Show()
                End If
            End If
        End Sub

        Private Sub RequiredConstraints_OnExecute()
            Dim iUpperBound, i As Integer
            Dim aSearchForm As MatchingConstraintsDialog
            Dim asValues() As String

            cad44instance.sDebugProcedure = "RequiredConstraints_OnExecute"
            ' ReDim to -1 leaves an empty array with upper bound -1. If nothing is put into it,
            ' the tab loop runs no times and the no-constraints message shows.
            ReDim asValues(-1)
            ' A False result ends the command silently here. Any message is left to
            ' GetExpectedData.
            If Not GetExpectedData(m_inventorApplication.ActiveDocument.FullFileName, "Constraint", asValues, m_inventorApplication.ActiveDocument.DocumentType, True) Then
                Exit Sub
            End If

            aSearchForm = New MatchingConstraintsDialog
            iUpperBound = asValues.GetUpperBound(0)
            For i = 0 To iUpperBound
                If Not cad44instance.isEmpty(asValues(i)) Then
                    ' Each tab is titled by its 1-based position in asValues, and empty entries
                    ' are skipped without renumbering. With entries 0 and 2 filled, the tabs are
                    ' "1" and "3".
                    NewConstraintTab(aSearchForm, asValues(i), asValues(i), -3, CStr(i + 1), "")
                End If
            Next

            If aSearchForm.ConstraintsTabControl.TabPages.Count = 0 Then
                cad44instance.CAD44MessageBox(cad44instance.GetText("No_Constraints_Required", "Es sind keine Beziehungen gefordert", "", "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
            Else
                aSearchForm.Icon = iconRCsmall
                aSearchForm.CancelCheckButton.Visible = False
                aSearchForm.ExitButton.Text = cad44instance.GetText("CloseLabel", "Beenden", "", "", "") ' "Beenden"
                aSearchForm.Text = cad44instance.GetText("Title_Constraint_Expected", "Liste erwarteter Beziehungen", "", "", "")
                aSearchForm.Show()
            End If
        End Sub

        ''' <summary>
        ''' Runs only the component step, passing True like the button path of CheckAll_OnExecute,
        ''' where the save path passes False.
        ''' </summary>
        Private Sub CheckComponents_OnExecute()
            CheckItems("Component", True)
        End Sub

        Private Sub ShowBoundingBox()
            DrawTightBoundingBox()
        End Sub

        Private Sub ConvertFiles()
            ConvertAll()
        End Sub

        Private Sub CAD44Help()
            Dim sAnswer As String = ""

            sAnswer = cad44instance.GetText("Addin_Help_001", "Hilfe", "", "", "")
            sAnswer = sAnswer & vbNewLine & cad44instance.GetText("Addin_Help_002", "Hier erscheint ein Hilfetext", "", "", "")
            sAnswer = sAnswer & vbNewLine & cad44instance.GetText("Addin_Help_003", "", "", "", "")
            ' The help text ends with the add-in's current state, because only this command is
            ' joined while the add-in is inactive.
            If cad44instance.bBralaNoIsInactive Then
                sAnswer = sAnswer & vbNewLine & vbNewLine & cad44instance.GetText("Addin_Is_Inactive", "Das Addin ist inaktiv", "", "", "")
            Else
                sAnswer = sAnswer & vbNewLine & vbNewLine & cad44instance.GetText("Addin_Is_Active", "Das Addin ist aktiv", "", "", "")
            End If

            ' The fallback text already includes the release and installation extension, so the
            ' origin is reported even with no text entry.
            sAnswer = sAnswer & vbNewLine & vbNewLine & cad44instance.GetText("Addin_Origin", "Das Addin stammt aus " & cad44instance.sInventorRelease & "." & cad44instance.sInstallationExtension, "", "", "")

            cad44instance.CAD44MessageBox(sAnswer, 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
        End Sub

        Private Sub WriteComponents()
            Dim sInsertedID As String
            Dim sActualFullFileName As String
            Dim sData As String
            Dim sHeader As String
            Dim i As Object
            Dim iNr As Integer

            ' Admin mode is checked first; without it, the command ends before it touches the
            ' document.
            If Not cad44instance.bAdminMode Then
                cad44instance.CAD44MessageBox(cad44instance.GetText("Only_Admin_Mode", "Diese Funktion steht nur im Admin-Mode zur Verfügung", "", "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
                Exit Sub
            End If

            ' Only assemblies have occurrences to write, so other document types end here with a
            ' message.
            If m_inventorApplication.ActiveDocument.DocumentType <> DocumentTypeEnum.kAssemblyDocumentObject Then
                cad44instance.CAD44MessageBox(cad44instance.GetText("Only_Assemblies_Are_Handled", "Es werden nur Baugruppen behandelt.", "", "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
                Exit Sub
            End If

            Try
                sInsertedID = ""
                sData = ""

                sActualFullFileName = m_inventorApplication.ActiveDocument.FullFileName
                ' An unsaved document has no file name to build the INI section from, so saving is
                ' required first.
                If cad44instance.isEmpty(sActualFullFileName) Then
                    cad44instance.CAD44MessageBox(cad44instance.GetText("Please_Save_First_Then_Check", "Vor der Überprüfung bitte die Datei speichern", "", "", ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
                    Exit Sub
                End If

                ' Removes the workspace path from the full name, so the section key is relative. A
                ' file at the workspace path followed by Sub\Frame.iam becomes Sub\Frame.iam.
                sActualFullFileName = sActualFullFileName.Replace(GetWorkSpacePath, "")
                sHeader = ALTEREL.ALTEREL.csCAD44ComponentIniSection & cad44instance.GetNormalizedFileName(sActualFullFileName)
                ' Emptying the section first means no key from an earlier, longer write survives
                ' the new list.
                cad44instance.INI_EmptySection(sHeader, cad44instance.sGeneralIniFile)

                ' iNr goes up only for non-empty identifiers, so keys stay gapless. With three
                ' occurrences whose second identifier is empty, the keys are Component with
                ' LeadingZeroes(1) and LeadingZeroes(2).
                iNr = 1
                For i = 1 To m_inventorApplication.ActiveDocument.ComponentDefinition.Occurrences.Count
                    sInsertedID = cad44instance.GetComponentIdentifier(m_inventorApplication.ActiveDocument.ComponentDefinition.Occurrences.Item(i), True)
                    cad44instance.sDebugPlace = "ID lower"
                    If cad44instance.isNotEmpty(sInsertedID) Then
                        cad44instance.INI_WriteValue(sHeader, "Component" & cad44instance.LeadingZeroes(iNr), sInsertedID, cad44instance.sGeneralIniFile)
                        iNr = iNr + 1
                    End If
                Next

                If Not bConvertFileRunning Then
                    cad44instance.ActionSuccessMessage()
                End If

            Catch ex As Exception
                ' Every failure inside the block ends in this one message box, with the exception
                ' text and the tag "5".
                cad44instance.ExecptionMesageBox(ex.ToString, "5")
            End Try
        End Sub

        ''' <summary>
        ''' Runs only the construction element step of the same CheckItems flow that
        ''' CheckAll_OnExecute uses.
        ''' </summary>
        Private Sub CheckConstElems_OnExecute()
            CheckItems("ConstElem", True)
        End Sub

    End Class

End Namespace
