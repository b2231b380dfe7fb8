' Reads INI sections into arrays and combo boxes, substitutes placeholder tokens in path and user
' strings, finds the INI file through a chain of fallback locations, keeps a custom property set
' up to date in Inventor documents, and builds colon-separated names for constraint entities. The
' fill methods use sGeneralIniFile when no file is passed, so they depend on that shared field
' having been set. The property set name chosen in AddCAD44PropertySet is kept in
' sCAD44PropertySet for later use. Option Compare Text makes every = and string comparison in this
' class case-insensitive.
Option Compare Text

Imports System.IO
Imports System.Windows.Forms

Partial Public Class ALTEREL
    ' IniFile-Werte

    ' Inventor-Parameter
    ' %Root%\%InventorRelease%\%CompleteHomePath%
    '(IV = Inventor; %CompleteGroupPath% = 2D_Symbole->IV-Bibliothek->IV-Hauptprojekt)
    '(HTHCAD44AppDataPath + "Bibliothek\%CompleteGroupPath")  "H:\Bibliothek\IV-Bibliothek\IVHauptprojekt\ALTEREL_Menue\Bibliothek"


    'Property Wert, der in Datei steht, wenn beim letzten Start des Teilemanagers ein Geometriefehler geprüft wurde

    'Aktuelle Version des ALTEREL-Eigenschaftensatzes
    ' 0.1 - 1.02 UserProperties
    ' 1.03 Part/Assembly UserProperties
    ' 1.04 Part/Assembly UserProperties
    ' 1.05 Veränderungen an den existierenden UserProperties

    ' Ab hier iniFile-Einträge
    'platzhalter für Individualisierung der INI-Datei

    '"%InventorRelease%"
    'Kompletter Name des ALTEREL-Registry-Schlüssel

    ' UseCaselevel aus der INI-Datei

    Public Sub FillMultiDimArray(ByVal psSection As String, ByRef pasArray(,) As String, Optional ByVal piDim As Integer = 1, Optional ByVal psFile As String = "", Optional pbSortEntries As Boolean = True)
        ' Fills a table with one row per key in the section. Column 0 holds the key, and columns 1
        ' to piDim hold parameters 0 to piDim-1 of its value. For example, 3 keys and piDim 2 give
        ' a 3 by 3 array whose row n holds key, parameter 0 and parameter 1.
        Dim piDimIndex As Integer
        Dim n As Integer
        Dim asList() As String

        If isEmpty(psFile) Then psFile = sGeneralIniFile
        asList = INI_ReadSectionKeys(psSection, psFile)
        ' Sorting happens before the array is sized and filled, so the row order follows the
        ' sorted keys.
        If pbSortEntries Then Array.Sort(asList)
        ' The upper bounds are inclusive, so this gives exactly asList.Length rows and piDim+1
        ' columns.
        ReDim pasArray(asList.GetUpperBound(0), piDim)

        For n = 0 To asList.GetUpperBound(0)
            pasArray(n, 0) = asList(n)
            For piDimIndex = 1 To piDim
                'Value bekommt den Index 0 als Boolsche Flag für Brauchbarkeit
                pasArray(n, piDimIndex) = INI_ReadValueParameter(psSection, asList(n), piDimIndex - 1, "", psFile)
            Next
        Next
    End Sub

    Public Sub FillComboBox(ByRef pComboBox As ComboBox, ByVal psSection As String, Optional ByVal psFile As String = "", Optional piParameter As Integer = 0, Optional ByVal pbSortEntries As Boolean = False)
        ' Replaces the whole content of the combo box with parameter piParameter of each entry in
        ' the section.
        Dim n As Integer
        Dim asList(0) As String
        If isEmpty(psFile) Then psFile = sGeneralIniFile

        FillArray(psSection, asList, psFile, piParameter, pbSortEntries)
        If pbSortEntries Then Array.Sort(asList)

        ' Clearing first keeps a repeated fill from appending duplicates.
        pComboBox.Items.Clear()
        pComboBox.Items.AddRange(asList)
    End Sub

    Public Sub FillComboBoxSorted(ByRef pComboBox As ComboBox, ByVal psSection As String, Optional ByVal psFile As String = "", Optional piParameter As Integer = 0, Optional ByVal pbSortEntries As Boolean = False)
        ' The pbSortEntries argument is not used here; True is always passed, so the list comes
        ' out sorted.
        Call FillComboBox(pComboBox, psSection, psFile, piParameter, True)
    End Sub

    ''' <summary>
    ''' The replacement order matters: a value inserted early that contains a later placeholder is
    ''' expanded by the later step, but a placeholder brought in by a later value is left
    ''' unexpanded.
    ''' </summary>
    Public Function ReplacePathPlaceholders(ByVal psResult As String) As String
        psResult = ReplacePlaceholder(psResult, csCompleteGroupPathReplace, sCompleteGroupPath)
        psResult = ReplacePlaceholder(psResult, csInventorReleaseReplace, sInventorRelease)
        psResult = ReplacePlaceholder(psResult, csCompleteHomePathReplace, sCompleteHomePath)
        psResult = ReplacePlaceholder(psResult, csGroupPathRootReplace, sGroupPathRoot)

        Return psResult
    End Function

    Public Function ReplaceUserPlaceholders(ByVal psResult As String) As String
        'Platzhalter werden ersetzt durch Variablen
        psResult = ReplacePlaceholder(psResult, sReplaceStringClass, sClass)
        psResult = ReplacePlaceholder(psResult, sReplaceStringGroup, sGroup)
        psResult = ReplacePlaceholder(psResult, sReplaceStringFirstName, sFirstName)
        psResult = ReplacePlaceholder(psResult, sReplaceStringPartner, sPartner)
        psResult = ReplacePlaceholder(psResult, sReplaceStringUserName, sUserName)

        Return psResult
    End Function

    Public Function ReplacePlaceholder(ByVal psResult As String, ByVal psPlaceHolder As String, ByVal psReplaceString As String) As String
        ' If any of the three strings is Nothing, the input is returned unchanged. String.Replace
        ' matches case-sensitively even under Option Compare Text.
        If Not psPlaceHolder Is Nothing And Not psReplaceString Is Nothing And Not psResult Is Nothing Then psResult = psResult.Replace(psPlaceHolder, psReplaceString)
        Return psResult
    End Function

    'Sucht die INI-Datei für ALTEREL
    Public Function IniFileFound(ByRef psIniFile As String, ByVal psEnvironmentVariableName As String, ByVal psRegistryKey As String) As Boolean
        ' The sources are tried in this order: the given path, the environment variable, the
        ' workspace constants, the registry, fixed drive paths, the add-in folder and finally the
        ' installation path. Each later step runs only while the file is still missing. psIniFile
        ' is passed ByRef and ends up holding the last path tried, even when the result is False.
        Dim psEnvVariableValue As Object
        Dim bIniFileNotFound As Boolean
        Dim csdir As String
        bIniFileNotFound = True
        WriteErrorLogEntry(psIniFile, "in", "Start")
        csdir = Directory.GetCurrentDirectory()
        If isNotEmpty(psIniFile) Then
            ' A passed-in path is accepted only if that file exists; an empty path goes straight
            ' to the fallbacks.
            bIniFileNotFound = Not My.Computer.FileSystem.FileExists(psIniFile)
            WriteErrorLogEntry(CStr(bIniFileNotFound), "Command:" + psEnvironmentVariableName, "Start")

        End If
        If (bIniFileNotFound) Then
            'Wenn die Datei über die Environment-Variable
            psEnvVariableValue = Environment.GetEnvironmentVariable(psEnvironmentVariableName)

            If Not IsNothing(psEnvVariableValue) Then
                ' The variable's value may itself contain %...% references, which are expanded
                ' before the existence check.
                psIniFile = Environment.ExpandEnvironmentVariables(psEnvVariableValue)
                If Not IsNothing(psIniFile) Then bIniFileNotFound = Not My.Computer.FileSystem.FileExists(psIniFile)
            End If
            WriteErrorLogEntry(psIniFile, "Environment:" + psEnvironmentVariableName, "Start")
        End If
        If (bIniFileNotFound) Then
            'Version 1094 und vorher gültig
            If areEqual(psEnvironmentVariableName, csCAD44GIni) Then
                psIniFile = csGeneralIniFile
            Else
                psIniFile = csLocalIniFile
            End If

            bIniFileNotFound = Not My.Computer.FileSystem.FileExists(psIniFile)
            WriteErrorLogEntry(psIniFile, "Workspace:" + psEnvironmentVariableName, "Start")
        End If
        If (bIniFileNotFound) Then
            'über die Registry
            If Not sCAD44RegKey Is Nothing Then
                ' csNone is the default returned when the value is missing, which the next checks
                ' use to skip a lookup that found nothing.
                psEnvVariableValue = My.Computer.Registry.GetValue(sCAD44RegKey, psRegistryKey, csNone)
                If Not psEnvVariableValue Is Nothing Then
                    If areNotEqual(CStr(psEnvVariableValue), csNone) Then
                        psIniFile = Environment.ExpandEnvironmentVariables(psEnvVariableValue)
                        If Not IsNothing(psIniFile) Then bIniFileNotFound = Not My.Computer.FileSystem.FileExists(psIniFile)
                    End If
                    WriteErrorLogEntry(psIniFile, "Registry:" + psEnvironmentVariableName, "Start")
                End If
            End If
        End If
        If (bIniFileNotFound) Then
            'Version <=1094
            If areEqual(psEnvironmentVariableName, csCAD44GIni) Then
                psIniFile = Environment.ExpandEnvironmentVariables("T:\alterel\tools44\ALTEREL.ini")
            Else
                psIniFile = Environment.ExpandEnvironmentVariables("H:\Testat.ini")
            End If
            bIniFileNotFound = Not My.Computer.FileSystem.FileExists(psIniFile)
            WriteErrorLogEntry(psIniFile, "back:" + psEnvironmentVariableName, "Start")
        End If
        'für Addins
        If bCallerIsAddin And bIniFileNotFound Then
            psIniFile = Environment.ExpandEnvironmentVariables("%AppData%\Autodesk\Inventor 2024\Addins\ALTEREL\ALTEREL.ini")
            bIniFileNotFound = Not My.Computer.FileSystem.FileExists(psIniFile)
            WriteErrorLogEntry(psIniFile, "addin_directory:" + psEnvironmentVariableName, "Start")
        End If
        ' The installation copy is a last resort for the general INI only.
        If bIniFileNotFound And areEqual(psEnvironmentVariableName, csCAD44GIni) Then
            psIniFile = sHTHCAD44AppDataPath + sGeneralInstIniFileName
            bIniFileNotFound = Not My.Computer.FileSystem.FileExists(psIniFile)
            WriteErrorLogEntry(psIniFile, "Installation:" + psEnvironmentVariableName, "Start")
        End If
        Return Not bIniFileNotFound
    End Function

    Public Sub AddCAD44PropertySet(ByRef oPropSets As Inventor.PropertySets)
        Dim sName As String
        Dim asPropertySetItems() As String
        Dim oPropSet As Inventor.PropertySet
        Dim bOK As Boolean
        Dim oProperty As Inventor.Property
        Dim n As Integer

        ' A document that cannot be modified is left as it is.
        If Not oPropSets.Parent.isModifiable Then Exit Sub

        Try
            'Wenn die ALTEREL ProperySet bereits angelegt ist, dann Ende
            If areEqual(oPropSets.Item("ALTEREL").Item(csVersion).Value, csCAD44PropertySetVersionID) Then
                If areEqual(oPropSets.Item("ALTEREL").Item(csGeometryError).Value, csNew) Then
                    oPropSets.Item("ALTEREL").Item(csGeometryError).Value = ""
                End If
                Exit Sub
            End If

        Catch oEx As Exception

        End Try

        ' A lower-case copy of the item list is used for matching, while the original spelling is
        ' kept for adding.
        ReDim asPropertySetItems(asCAD44PropertySetItems.GetUpperBound(0))
        bOK = True
        For n = 0 To asPropertySetItems.GetUpperBound(0)
            asPropertySetItems(n) = asCAD44PropertySetItems(n)
            asPropertySetItems(n) = asPropertySetItems(n).ToLower
        Next

        For Each oPropSet In oPropSets
            ' This comparison is case-insensitive because of Option Compare Text.
            If oPropSet.Name = "ALTEREL" Then bOK = False
        Next
        If bOK Then
            'Versuch den ALTEREL-Propertyset neu anzulegen
            Try
                oPropSets.Add("ALTEREL", Reflection.Missing.Value)
                sCAD44PropertySet = "ALTEREL"
            Catch
                'PropertySet auf einen existierenden oder den Standart-Propertyset setzen
                sCAD44PropertySet = csUserPropertySet
            End Try
        End If
        ' At higher debug levels the properties always go into the user property set.
        If iDebugLevel > 2 Then sCAD44PropertySet = csUserPropertySet

        ' If the set already existed, bOK is False and sCAD44PropertySet keeps whatever value it
        ' held before.
        oPropSet = oPropSets(sCAD44PropertySet)
        Try
            If areEqual(oPropSet.Item(csVersion).Value, csCAD44PropertySetVersionID) Then Exit Sub

        Catch oEx As Exception

        End Try
        ' Example: with items Version and StartTime and a set holding version and Foo, version is
        ' matched and blanked, Foo is deleted from the own set, and only StartTime is added below.
        For Each oProperty In oPropSet
            sName = oProperty.Name
            sName = sName.ToLower
            ' Matching ignores case. A matched entry is blanked so it is not added again;
            ' properties not in the list are removed from the own set only, the user's stay.
            n = Array.IndexOf(asPropertySetItems, oProperty.Name.ToLower)
            If n > -1 Then
                asPropertySetItems(n) = ""
            ElseIf areNotEqual(sCAD44PropertySet, csUserPropertySet) Then
                oProperty.Delete()
            End If
        Next

        For n = 0 To asPropertySetItems.GetUpperBound(0)
            ' New properties get the original spelling from asCAD44PropertySetItems and no value.
            If isNotEmpty(asPropertySetItems(n)) Then oPropSet.Add("", asCAD44PropertySetItems(n), Reflection.Missing.Value)
        Next

        ' Counter properties that are still empty start at 0, so later arithmetic on them has a
        ' number to work with.
        If isEmpty(oPropSet.Item(csStartTime).Value) Then oPropSet.Item(csStartTime).Value = 0
        If isEmpty(oPropSet.Item(csStarterCount).Value) Then oPropSet.Item(csStarterCount).Value = 0
        If isEmpty(oPropSet.Item(csNoOfComponents).Value) Then oPropSet.Item(csNoOfComponents).Value = 0
        If isEmpty(oPropSet.Item(csNoOfComponentChecks).Value) Then oPropSet.Item(csNoOfComponentChecks).Value = 0
        If isEmpty(oPropSet.Item(csNoOfConstraintChecks).Value) Then oPropSet.Item(csNoOfConstraintChecks).Value = 0
        If isEmpty(oPropSet.Item(csNoOfConstElemChecks).Value) Then oPropSet.Item(csNoOfConstElemChecks).Value = 0

        ' Stamping the version makes the early exit above apply on the next call. csNew marks the
        ' set as freshly built until that next call blanks it.
        oPropSet.Item(csVersion).Value = csCAD44PropertySetVersionID
        oPropSet.Item(csGeometryError).Value = csNew
    End Sub

    ''' <summary>
    ''' Work features are named by their translated names, while faces, edges and vertices use the
    ''' passed ID. Any other type yields an empty string and shows a message box when debugging is
    ''' on.
    ''' </summary>
    Private Function GetConstraintNameFromEntity(ByVal poEntity As Object, _
                                           ByVal psEntityID As String, _
                                           Optional ByVal pbSimplify As Boolean = True) _
                                           As String

        Dim sResult As String = ""
        Dim bContinue As Boolean

        Select Case CType(poEntity.Type, Inventor.ObjectTypeEnum)
            Case Inventor.ObjectTypeEnum.kWorkPlaneObject, _
                Inventor.ObjectTypeEnum.kWorkPlaneProxyObject, _
                Inventor.ObjectTypeEnum.kWorkAxisObject, _
                Inventor.ObjectTypeEnum.kWorkAxisProxyObject, _
                Inventor.ObjectTypeEnum.kWorkPointObject, _
                Inventor.ObjectTypeEnum.kWorkPointProxyObject
                sResult = TranslateEntityName(poEntity.Name, pbSimplify, False)

            Case Inventor.ObjectTypeEnum.kFaceObject, _
                Inventor.ObjectTypeEnum.kFaceProxyObject, _
                Inventor.ObjectTypeEnum.kEdgeObject, _
                Inventor.ObjectTypeEnum.kEdgeProxyObject, _
                Inventor.ObjectTypeEnum.kVertexObject, _
                Inventor.ObjectTypeEnum.kVertexProxyObject

                sResult = psEntityID

            Case Else
                If iDebugLevel > 0 Then MsgBox("Missing entity type " + psEntityID)
                Return ""
        End Select

        bContinue = True
        ' This walks outward through ContainingOccurrence until reading it throws, prefixing each
        ' occurrence name. For example, face ID F1 inside occurrence A, which lies inside B, gives
        ' B:A:F1 with the names in translated form, lowercased when simplifying.
        While bContinue
            Try
                poEntity = poEntity.ContainingOccurrence
            Catch oEx As Exception
                bContinue = False
            End Try
            If bContinue Then sResult = TranslateEntityName(poEntity.Name, pbSimplify, True) & ":" & sResult
        End While

        If pbSimplify Then
            Return sResult.ToLower
        Else
            Return sResult
        End If
    End Function

    Private Function GetOffSet(ByVal poConstraint As Object) As String
        ' The leading colon lets the reduced offset expression be appended directly to a
        ' constraint name.
        Return ":" & ReduceExpression(poConstraint.Offset.Expression)
    End Function

End Class
