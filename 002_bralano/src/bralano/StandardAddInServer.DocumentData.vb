' Gathers document data for the add-in as display strings: the parameter files a set of parameters
' uses, mass, volume, center of mass and range boxes. Points are written as text through
' cad44instance.WritePoint, and "(0|0|0)" stands for any value that is missing or zero. Before
' each step the code stores a label in the shared cad44instance.sDebugPlace, so the last label
' written names the step being worked on. Paths are shortened against the active Inventor
' project's workspace, in both its local and its UNC form.
Imports Inventor.DrawingViewsEnumerator
Imports System.Windows.Forms
Imports System.IO
Imports ALTEREL
Imports Microsoft.Win32
Imports Excel = Microsoft.Office.Interop.Excel


Namespace bralano
Partial Public Class StandardAddInServer

#Region "Inventor Kommandos am Client anpassen"

#Region " Lokale Declarations. Hier können Programmteile zentral eingetragen werden um sie von Commands auf dem Client laufen zu lassen. "

    ''' <summary>
    ''' Builds a semicolon-separated list of the derived parameter tables and then the parameter
    ''' tables. Each new entry is put in front, so the output is in reverse order: tables a then b
    ''' give "b;a", and parameter tables come before derived ones. The result is empty when there
    ''' are no tables. A missing file only brings up a message box, and its path is still added.
    ''' </summary>
    Private Function GetParameterFiles(ByVal poParameters As Inventor.Parameters) As String

        GetParameterFiles = ""
        Dim sParameterFilePath As String = ""
        Dim sParameterFile As String = ""
        Dim sReturn As String = ""
        Dim iCount As Integer
        Dim iLoop As Integer

        iCount = poParameters.DerivedParameterTables.Count
        For iLoop = 1 To iCount
            If Not cad44instance.isEmpty(GetParameterFiles) Then
                GetParameterFiles = ";" & GetParameterFiles
            End If
            sParameterFilePath = poParameters.DerivedParameterTables.Item(iLoop).ReferencedDocumentDescriptor.FullDocumentName
            If Not My.Computer.FileSystem.FileExists(sParameterFilePath) Then
                cad44instance.CAD44MessageBox(cad44instance.GetText("Parameter_File_Does_Not_Exist", "Die in der Datei " & poParameters.DerivedParameterTables.Item(iLoop).Parent.Document.FullFileName & " verwendete Parameter-Datei " & sParameterFilePath & " existiert nicht", poParameters.DerivedParameterTables.Item(iLoop).Parent.Document.FullFileName, sParameterFilePath, ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
            End If
            sReturn = DeleteWorkSpacePath(sParameterFilePath)
            ' Takes off the workspace prefix, and then the UNC prefix with case ignored. For a
            ' workspace "C:\WS\" and the path "C:\WS\Tables\a.xlsx" this gives "Tables\a.xlsx".
            sReturn = sParameterFilePath.Replace(GetWorkSpacePath(), "")
            If sReturn.ToLower.StartsWith(GetWorkSpacePathUNC.ToLower) Then
                sReturn = sReturn.ToLower.Replace(GetWorkSpacePathUNC.ToLower, "")
            End If

            ' When areEqual finds the path and the stripped text different, the file is under the
            ' workspace and only its name is kept ("a.xlsx"). A file outside the workspace keeps
            ' its full path.
            If Not cad44instance.areEqual(sParameterFilePath, sReturn) Then
                sParameterFilePath = Path.GetFileName(sParameterFilePath)
            End If

            GetParameterFiles = sParameterFilePath & GetParameterFiles
        Next
        iCount = poParameters.ParameterTables.Count
        For iLoop = 1 To iCount
            If Not cad44instance.isEmpty(GetParameterFiles) Then
                GetParameterFiles = ";" & GetParameterFiles
            End If
            sParameterFilePath = poParameters.ParameterTables.Item(iLoop).FileName
            If Not My.Computer.FileSystem.FileExists(sParameterFilePath) Then
                cad44instance.CAD44MessageBox(cad44instance.GetText("Parameter_File_Does_Not_Exist", "Die in der Datei " & poParameters.ParameterTables.Item(iLoop).Parent.Document.FullFileName & " verwendete Parameter-Datei " & sParameterFilePath & " existiert nicht", poParameters.ParameterTables.Item(iLoop).Parent.Document.FullFileName, sParameterFilePath, ""), 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
            End If
            sReturn = DeleteWorkSpacePath(sParameterFilePath)
            ' Unlike derived tables, a parameter table keeps its path relative to the workspace.
            ' When the UNC prefix matched, the whole path ends up in lower case.
            sParameterFilePath = sParameterFilePath.Replace(GetWorkSpacePath(), "")
            If sParameterFilePath.ToLower.StartsWith(GetWorkSpacePathUNC.ToLower) Then
                sParameterFilePath = sParameterFilePath.ToLower.Replace(GetWorkSpacePathUNC.ToLower, "")
            End If

            GetParameterFiles = sParameterFilePath & GetParameterFiles
        Next
    End Function

    ''' <summary>
    ''' Returns its results through the ByRef strings. Mass and volume pass through
    ''' TruncateDecimalValue.
    ''' </summary>
    Private Sub GetMassProperties(ByVal poMassProperties As Inventor.MassProperties, _
                          ByRef psMass As String, _
                          ByRef psCenterOfMass As String, _
                          ByRef psVolume As String)

        cad44instance.sDebugPlace = "Masse"
        psMass = cad44instance.TruncateDecimalValue(poMassProperties.Mass)

        cad44instance.sDebugPlace = "Schwerpunkt"
        psCenterOfMass = "(0|0|0)"

        ' A body with no mass keeps the center of mass "(0|0|0)", and CenterOfMass is not read.
        If poMassProperties.Mass <> 0 Then

            psCenterOfMass = cad44instance.WritePoint(poMassProperties.CenterOfMass)
        End If

        cad44instance.sDebugPlace = "Volumen"
        psVolume = cad44instance.TruncateDecimalValue(poMassProperties.Volume)

    End Sub

    ''' <summary>
    ''' Each corner is filled in separately. A corner that is Nothing becomes "(0|0|0)".
    ''' </summary>
    Private Sub GetRangeBox(ByVal poRangebox As Inventor.Box, _
                                    ByRef psRangeBoxMin As String, _
                                    ByRef psRangeBoxMax As String)

        cad44instance.sDebugPlace = "RangeBoxMin"
        If poRangebox.MinPoint IsNot Nothing Then
            psRangeBoxMin = cad44instance.WritePoint(poRangebox.MinPoint)
        Else
            psRangeBoxMin = "(0|0|0)"
        End If

        cad44instance.sDebugPlace = "RangeBoxMax"
        If poRangebox.MaxPoint IsNot Nothing Then
            psRangeBoxMax = cad44instance.WritePoint(poRangebox.MaxPoint)
        Else
            psRangeBoxMax = "(0|0|0)"
        End If

    End Sub

    ''' <summary>
    ''' A part with no surface bodies gets "(0|0|0)" for both corners and returns before any box is
    ''' computed. This matters because CalculateTightBoundingBoxMulti would return an empty box.
    ''' </summary>
    Private Sub GetTightRangeBox(ByVal poComponentDefinition As Inventor.PartComponentDefinition, _
                                    ByRef psRangeBoxMin As String, _
                                    ByRef psRangeBoxMax As String)

        Dim lSurfaceBodyCount As Integer
        Dim oBox As Inventor.Box

        cad44instance.sDebugPlace = "RangeBoxMin"
        lSurfaceBodyCount = poComponentDefinition.SurfaceBodies.Count

        If lSurfaceBodyCount = 0 Then

            psRangeBoxMax = "(0|0|0)"
            psRangeBoxMin = "(0|0|0)"
            Exit Sub
        End If

        ' 3D Darstellung bei mehreren Körpern
        oBox = CalculateTightBoundingBoxMulti(poComponentDefinition)

        If oBox.MinPoint IsNot Nothing Then
            psRangeBoxMin = cad44instance.WritePoint(oBox.MinPoint)
        Else
            psRangeBoxMin = "(0|0|0)"
        End If

        cad44instance.sDebugPlace = "RangeBoxMax"
        If oBox.MaxPoint IsNot Nothing Then
            psRangeBoxMax = cad44instance.WritePoint(oBox.MaxPoint)
        Else
            psRangeBoxMax = "(0|0|0)"
        End If

    End Sub

    ''' <summary>
    ''' Merges the box of each surface body into one box by taking the smaller minimum and the
    ''' larger maximum on each axis. For example, (0,0,0)-(10,5,2) and (-3,1,0)-(4,8,2) give
    ''' (-3,0,0)-(10,8,2).
    ''' </summary>
    Private Function CalculateTightBoundingBoxMulti(ByVal poComponentDefinition As Inventor.PartComponentDefinition) As Inventor.Box

        cad44instance.sDebugPlace = "RangeBoxMin"
        Dim lNbrSurfBodies As Integer = poComponentDefinition.SurfaceBodies.Count

        ' The tolerance passed to each body box is one hundredth of dSignificantVariation, so 0.5
        ' gives 0.005.
        Dim SmallTolerance As Double = cad44instance.dSignificantVariation * 0.01   ' 1 percent

        Dim oSurfBody As Inventor.SurfaceBody
        ' To manually create a transient box object, we'll need a TransientGeometry object
        Dim transGeom As Inventor.TransientGeometry = m_inventorApplication.TransientGeometry

        Dim oBox As Inventor.Box

        ' Zero bodies give the empty box from TransientGeometry.CreateBox rather than a box at the
        ' origin.
        If lNbrSurfBodies = 0 Then
            oBox = transGeom.CreateBox() ' create an empty box object, expandable
            CalculateTightBoundingBoxMulti = oBox
            Exit Function
        End If

        oSurfBody = poComponentDefinition.SurfaceBodies.Item(1)
        oBox = CalculateTightBoundingBox(oSurfBody, SmallTolerance)

        Dim oTempBox As Inventor.Box
        Dim MinPoint As Inventor.Point
        Dim MaxPoint As Inventor.Point

        Dim nBodyIndic As Integer
        ' Body 1 seeds the box, so the merge starts at 2. With a single body the loop is skipped
        ' and that body's box is returned as it is.
        For nBodyIndic = 2 To lNbrSurfBodies

            MinPoint = oBox.MinPoint
            MaxPoint = oBox.MaxPoint

            oSurfBody = poComponentDefinition.SurfaceBodies.Item(nBodyIndic)
            oTempBox = CalculateTightBoundingBox(oSurfBody, SmallTolerance)

            If oTempBox.MinPoint.X < MinPoint.X Then
                MinPoint.X = oTempBox.MinPoint.X
            End If

            If oTempBox.MinPoint.Y < oBox.MinPoint.Y Then
                MinPoint.Y = oTempBox.MinPoint.Y
            End If
            If oTempBox.MinPoint.Z < oBox.MinPoint.Z Then
                MinPoint.Z = oTempBox.MinPoint.Z
            End If

            If oTempBox.MaxPoint.X > oBox.MaxPoint.X Then
                MaxPoint.X = oTempBox.MaxPoint.X
            End If

            If oTempBox.MaxPoint.Y > oBox.MaxPoint.Y Then
                MaxPoint.Y = oTempBox.MaxPoint.Y
            End If
            If oTempBox.MaxPoint.Z > oBox.MaxPoint.Z Then
                MaxPoint.Z = oTempBox.MaxPoint.Z
            End If

            ' The adjusted corner points are written back on each pass, so the next body is
            ' compared against the box merged so far.
            oBox.MinPoint = MinPoint
            oBox.MaxPoint = MaxPoint
        Next

        CalculateTightBoundingBoxMulti = oBox
    End Function

    ''' <summary>
    ''' In Inventor's Documents.Add, psFile is the template file name and True makes the new
    ''' document visible.
    ''' </summary>
    Public Sub CreateDoc(ByVal psFile As String, ByVal poDocumentType As Inventor.DocumentTypeEnum)
        Dim oDocument As Inventor.Document
        oDocument = m_inventorApplication.Documents.Add(poDocumentType, psFile, True)
    End Sub

    ''' <summary>
    ''' Reports True only when both corners are written as exactly "(0|0|0)". Through GetRangeBox
    ''' this covers corners that are Nothing, and also a box whose corners both print as the origin.
    ''' </summary>
    Private Function isRangeBoxEmpty(ByVal poRangebox As Inventor.Box) As Boolean

        cad44instance.sDebugPlace = "isRangeBoxEmpty"

        Dim sRangeBoxMin As String = ""
        Dim sRangeBoxMax As String = ""

        GetRangeBox(poRangebox, sRangeBoxMin, sRangeBoxMax)

        If cad44instance.areNotEqual(sRangeBoxMin, "(0|0|0)") Or cad44instance.areNotEqual(sRangeBoxMax, "(0|0|0)") Then
            isRangeBoxEmpty = False
        Else
            isRangeBoxEmpty = True
        End If

    End Function

    ''' <summary>
    ''' Makes sure the path ends with a backslash, so "C:\WS" becomes "C:\WS\". Replace in
    ''' GetParameterFiles then also removes the separator, and relative paths do not begin with "\".
    ''' </summary>
    Private Function GetWorkSpacePath() As String

        GetWorkSpacePath = m_inventorApplication.DesignProjectManager.ActiveDesignProject.WorkspacePath
        If cad44instance.areNotEqual(Right(GetWorkSpacePath, 1), "\") Then GetWorkSpacePath = GetWorkSpacePath & "\"

    End Function

    ''' <summary>
    ''' Passes the same workspace path, with its trailing backslash, through Translate2UNC.
    ''' GetParameterFiles can then recognise files that are opened through a network share.
    ''' </summary>
    Private Function GetWorkSpacePathUNC() As String

        Dim sWorkSpacePath As String

        sWorkSpacePath = GetWorkSpacePath()

        GetWorkSpacePathUNC = cad44instance.Translate2UNC(sWorkSpacePath)

    End Function

    ''' <summary>
    ''' Runs the full CheckItems on the currently active document, with empty strings for the last
    ''' two arguments.
    ''' </summary>
    Public Overloads Sub CheckItems(ByVal psKind As String, Optional ByVal pbUserCheck As Boolean = True)
        ' Spezialfunktionen innerhalb der Checklisten Funktion. In diesem Teil sind nur Funktionen eingetragen die eine Sonderbehandlung erfordern.
        ' Dieser String wird nicht vorgegeben und muss frei bzw. in Abstimmung mit den Kunden vergeben werden.
        ' In dieser Funktion können Programmteile zentral eingetragen werden um sie von Commands auf dem Client laufen zu lassen.
        CheckItems(psKind, m_inventorApplication.ActiveDocument, pbUserCheck, "", "")

    End Sub

#End Region

#End Region

End Class

End Namespace
