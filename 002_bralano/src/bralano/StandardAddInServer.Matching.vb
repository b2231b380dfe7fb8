' Matches expected entries (constraints, components, work elements) against entries found in a
' document, and provides helpers that decide whether a file should be converted or written and
' that read document properties and parameters. MatchData runs the exact pass: it pairs identical
' strings, blanks both sides, and records each pair in the matched array. SpecialHandling then
' sends each kind to a looser pass. These passes work on the same arrays by reference and advance
' the shared found-count. At the end, empty entries are moved to the back of every array. Callers
' therefore see blanked inputs and a matched array filled from the front. Configuration,
' comparison and localized text all come from the shared cad44instance.
Imports Inventor
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Drawing
Imports System.Windows.Forms

Namespace bralano
	Partial Public Class StandardAddInServer
    Implements ApplicationAddInServer

    ''' <summary>
    ''' Penalty added to a work-element tally when an entry's name does not start with its type.
    ''' SpecialHandlingConstElem group-matches a type only when its tally is exactly zero. A single
    ''' such entry adds 10000, which keeps that type out of the group match.
    ''' </summary>
    Const ciScoringOneItemEqual As Integer = 10000


#Region " ALTEREL Code " '-----------------------------------------------------------
	''' <summary>
	''' Returns False when the lower-cased path contains oldversions, or contains 20 together with
	''' any entry of asInventorReleases. Otherwise it returns True. The release scan only runs when
	''' 20 occurs somewhere in the path.
	''' </summary>
	Public Function isFileToConvert(psFile as string) as boolean 
		'--------------------------------------------------------------
		' General Plan		
		'  Files with an Inventor version in filename should not be converten
		'  Files in OldVersion dir should not be converted
		psFile = psFile.ToLower
		' Setting False first lets each Exit Function below report that the file should not be
		' converted.
		isFileToConvert = False
		if psfile.IndexOf("oldversions") > -1 then Exit Function
		if psfile.IndexOf("20") > -1 then
			For i as Integer = 0 to cad44instance.asInventorReleases.GetUpperBound(0)
				' The path was lower-cased, so a release entry only matches if it is stored in
				' lower case itself.
				if psFile.IndexOf(cad44instance.asInventorReleases(i)) > -1	then
					Exit Function
				end if
			Next
		end if
		
		return true 
	End Function

	''' <summary>
	''' Opens the file visible and switches it to the isometric view before saving, so the saved
	''' file carries that view. When bWriteData is set, data is written while the document is still
	''' open. Then the document is closed.
	''' </summary>
	Public Sub OpenCloseDoc(psFile as string)  
		Dim oDocument as inventor.Document
		oDocument = m_InventorApplication.Documents.Open (psFile,true) 
		' Runs between Open and Save so the changed view is part of what gets saved.
		m_InventorApplication.CommandManager.ControlDefinitions ("AppIsometricViewCmd") _
			.Execute ()
		oDocument.Save()

		if bWriteData then
			' Assemblies write components, ConstElems and constraints. Parts write only
			' ConstElems. Other document types write nothing.
			if oDocument.DocumentType = inventor.DocumentTypeEnum.kAssemblyDocumentObject then
				WriteComponents()
				WriteConstElems()
				WriteConstraints()
			elseif oDocument.DocumentType = inventor.DocumentTypeEnum.kPartDocumentObject then
				WriteConstElems()
			end If
		End If
		oDocument.Close(false) 
	End Sub

	Public Function GetActualProject() as String
		' Name of the design project Inventor currently has active.
		GetActualProject = m_InventorApplication.DesignProjectManager.ActiveDesignProject.Name
	End Function 

	''' <summary>
	''' Differs from isCAD44DeliveredFile only in the CAD44ID value it requires: default instead of
	''' alterel. Both read the property set whose name is held in cad44instance.sCAD44PropertySet.
	''' </summary>
	Public Function isCAD44DeliveredToProceedFileUnsaved( _
			DocumentObject as Inventor.Document) as Boolean
		'--------------------------------------------------------------
		' General Plan
		'   Get ALTEREL properties and check if it is the default
		Dim ocCAD44Properties as Inventor.PropertySet
		
		Dim oProperty as Inventor.Property
		Dim sValue as string
		Dim bDoc as Boolean

		ocCAD44Properties = DocumentObject.PropertySets( _
				cad44instance.sCAD44PropertySet)

		' True only when CAD44ID is "default" and Lieferant is "alterel", compared lower-cased.
		sValue = ocCAD44Properties("CAD44ID").Value.ToString.ToLower
		bDoc = cad44instance.areEqual(sValue, "default".ToLower)
			
		sValue = ocCAD44Properties("Lieferant").Value.ToString.ToLower
		bDoc = cad44instance.areEqual(sValue, "alterel")And bDoc
		return bDoc
	End Function

	''' <summary>
	''' Reads the same property set as the function above, but requires alterel in both CAD44ID and
	''' Lieferant.
	''' </summary>
	Public Function isCAD44DeliveredFile( _
			DocumentObject as Inventor.Document) as Boolean
		'--------------------------------------------------------------
		' General Plan
		'   Get ALTEREL properties and check if the file is from ALTEREL
		Dim ocCAD44Properties as Inventor.PropertySet
		
		Dim oProperty as Inventor.Property
		Dim sValue as string
		Dim bDoc as Boolean

		ocCAD44Properties = DocumentObject.PropertySets( _
				cad44instance.sCAD44PropertySet)

		' Both CAD44ID and Lieferant must be "alterel".
		sValue = ocCAD44Properties("CAD44ID").Value.ToString.ToLower
		bDoc = cad44instance.areEqual(sValue, "alterel")
			
		sValue = ocCAD44Properties("Lieferant").Value.ToString.ToLower
		bDoc = cad44instance.areEqual(sValue, "alterel")And bDoc
		return bDoc
	End Function

	''' <summary>
	''' Looks in the active assembly, part or drawing for the parameter named sDesignParameter. Its
	''' value is returned only when the value's text appears in asDesignParameterOtherValues. In
	''' every other case the result is empty: no active document, another document type, no
	''' parameter with that name, or a value not in the list.
	''' </summary>
	Public Function GetValueDesignParameter() As String
		Dim ActualVersion As String
		Dim iMaxParameters As Integer = 0
		Dim iParameter As Integer
		Dim ocParameters As Inventor.Parameters

		If (m_InventorApplication.ActiveDocument is nothing) then
			return ""
		else
			'Document erzeugen
			If m_InventorApplication.ActiveDocument.DocumentType = _
					Inventor.DocumentTypeEnum.kAssemblyDocumentObject Then 
				Dim AssemblyDoc As Inventor.AssemblyDocument = _
						CType(m_InventorApplication.ActiveDocument, _
						Inventor.AssemblyDocument) 
				' Inventor's Parameters collection is indexed from 1, so Count serves as the
				' inclusive upper bound of the loop below.
				iMaxParameters = AssemblyDoc.ComponentDefinition.Parameters.Count 
				ocParameters = AssemblyDoc.ComponentDefinition.Parameters 

			ElseIf m_InventorApplication.ActiveDocument.DocumentType = _
					Inventor.DocumentTypeEnum.kPartDocumentObject Then 
				Dim oPartDoc As Inventor.PartDocument = _
						CType(m_InventorApplication.ActiveDocument, _
						Inventor.PartDocument) 
				iMaxParameters = oPartDoc.ComponentDefinition.Parameters.Count 
				ocParameters = oPartDoc.ComponentDefinition.Parameters 
			
			ElseIf m_InventorApplication.ActiveDocument.DocumentType = _
					Inventor.DocumentTypeEnum.kDrawingDocumentObject Then 
				Dim DrawingDoc As Inventor.DrawingDocument = _
						CType(m_InventorApplication.ActiveDocument, _
						Inventor.DrawingDocument) 
				iMaxParameters = DrawingDoc.Parameters.Count 
				ocParameters = DrawingDoc.Parameters 
			
			Else 
				return ""
			End If

			If iMaxParameters > 0 Then 
			'Für alle Parameter 
			For iParameter = 1 To iMaxParameters 
				Dim sName As String 
				sName = ocParameters.Item(iParameter).Name
				'Find Value for Design parameter
				If cad44instance.areEqual(ocParameters.Item(iParameter).Name, _
						cad44instance.sDesignParameter) Then 
					' Array.IndexOf compares with plain string equality, case included, so the
					' value's text must equal a list entry exactly.
					If Array.IndexOf( _
							cad44instance.asDesignParameterOtherValues, _
							CStr(ocParameters.Item(iParameter).Value)) > -1 Then 
						Return ocParameters.Item(iParameter).Value
					end if
					' The first parameter whose name matches ends the search, even when its value
					' is not in the list.
					Return ""
				End If
			Next iParameter 
		End If 
		Return ""
		End If
	End Function 

	''' <summary>
	''' Exact matching pass. Each test entry is looked up in pasCompareData; a hit is copied to the
	''' next free slot of pasMatchedData and blanked in both arrays. Because of the blanking,
	''' duplicates pair one-to-one: two identical test entries against one compare entry match once.
	''' pasMatchedData needs at least as many slots as there are matches. The result is the match
	''' count.
	''' </summary>
	Public Function MatchData(psKind as String, ByRef pasCompareData() As String, ByRef pasTestData() As String, ByRef pasMatchedData() As String, _
 			byref psConstraintsWithUncertainGeometry as string) As String
	 
		Dim iIndex As Integer 
		Dim iFounditems As Integer 
		
		iFounditems = 0
		psConstraintsWithUncertainGeometry =""
		
		' Example: compare {A,B,C} and test {C,X,A}. C matches index 2, so matched(0)=C and
		' compare becomes {A,B,""}. X has no match. A then gives matched(1)=A. The result is 2,
		' and the rest of matched is cleared.
		For iCompare As Integer = 0 To pasTestData.GetUpperBound(0)
			iIndex = Array.IndexOf(pasCompareData, pasTestData(iCompare)) 
			' The non-empty test stops blank test slots from pairing with compare slots that were
			' blanked earlier in this loop.
			If iIndex > -1 And Not cad44instance.isEmpty(pasTestData(iCompare)) Then 
				cad44instance.DebugMsgBox("Matching Item " & pasCompareData(iIndex), 3) 
				pasMatchedData(iFounditems) = pasCompareData(iIndex) 
				pasCompareData(iIndex) = "" 
				' For constraints, entries containing @1, @2 or @3 still count as matched. They
				' are also appended, through WriteConstraint, to the by-ref text so the caller can
				' handle their geometry separately.
				if cad44instance.areEqual(psKind , "Constraint") _
				   And (pasTestData(iCompare).IndexOf ("@1") > -1 _
				   Or pasTestData(iCompare).IndexOf ("@2") > -1 _
				   Or pasTestData(iCompare).IndexOf ("@3") > -1 ) then
					'Collect constraint for special handling 
					psConstraintsWithUncertainGeometry = _
						psConstraintsWithUncertainGeometry & _
						WriteConstraint(pasTestData(iCompare), "*", False)
				end if
				pasTestData(iCompare) = "" 
				iFounditems +=1
			End If 
		Next iCompare 
		' Clears leftovers from earlier use, so pasMatchedData holds exactly iFounditems entries
		' at its front.
		For iCompare As Integer = iFounditems To pasMatchedData.GetUpperBound(0) 
			pasMatchedData(iCompare) = "" 
		Next iCompare 
		Return  iFounditems 
	End Function 

	'Handle some special cases constraints
	Public Sub SpecialHandlingConstraints( _ 
		byRef piFounditems as Integer, _
		byRef pasExpectedData() As String , _
		byRef pasTestData() As String ,  _
		byRef pasMatchedData() As String,  _
		ByRef pasInventorConstraintNames() As String,  _
		byref psConstraintsWithUncertainGeometry as String)
		'--------------------------------------------------------------
		' General Plan
		'   Very special handling for some constraints
		'
		cad44instance.sDebugPlace = "Find entries which may belong to one UCS-constraint"
		' Runs on the arrays left by the exact pass. It first collapses UCS triples, then retries
		' unmatched Mate entries whose solution type differs. Each match advances piFounditems and
		' copies the test entry into pasMatchedData at the old count. It then blanks the test
		' entry, its Inventor constraint name and the expected entry.
		cad44instance.DebugMsgBox(cad44instance.sDebugPlace, 3) 
		Dim sCompLC as String 
		Dim sTestLC as String 
		Dim sTemp as String 
		
		Dim iIndexExp as integer
		' Gives every test slot already consumed by the exact pass a blank constraint name as
		' well.
		For iTest As Integer = 0 To pasTestData.GetUpperBound(0) 
			If cad44instance.isEmpty(pasTestData(iTest)) Then
				pasInventorConstraintNames (iTest) = ""
			end if
		Next iTest

		'Find UCS-constraint which got a nonmatching first constraint.
		' Means all other parts have been found as match.
		if piFounditems < pasExpectedData.GetUpperBound(0)+1 then
			'UCS-constraint lead to 3 constraint on the same values, only of 3 of Inventor is an UCS constraint.
			for iExpect as integer = 0 to pasExpectedData.GetUpperBound(0) -2
				' Runs only while expected entries remain unmatched. A UCS triple is three
				' consecutive entries that become identical once xz-ebene in the second and
				' yz-ebene in the third are replaced by xy-ebene. The first entry is compared
				' unchanged, so it must be the xy-ebene one; triples in another order are not
				' collapsed.
				If Not cad44instance.isEmpty(pasExpectedData(iExpect)) Then
					if cad44instance.areEqual(pasExpectedData(iExpect),pasExpectedData(iExpect+1).Replace("xz-ebene", "xy-ebene")) _
						And cad44instance.areEqual(pasExpectedData(iExpect), pasExpectedData(iExpect+2).Replace("yz-ebene", "xy-ebene")) then
						cad44instance.DebugMsgBox("UCS-constraint Item: " & pasExpectedData(iExpect) , 3)
						'Normalize UCS-constraint Name
						pasExpectedData(iExpect) = pasExpectedData(iExpect).Replace(";Flush", ";UCS")
						
						'By correct expected data written from Previous versions is named wrong
						Dim asTemp() as string
						asTemp = pasExpectedData(iExpect).Split(";")
						' When the first field is not a user constraint name per
						' isUserConstraintName, it is replaced by the localized BKS2BKS text, so
						' both sides get the same generated name.
						if not isUserConstraintName (asTemp(0)) then
							pasExpectedData(iExpect) = pasExpectedData(iExpect).Replace( _
								asTemp(0) & ";", cad44instance.GetText("BKS2BKS", "BKS zu BKS", "", "", "") & ";")
						end if
						' Drops the >xy-ebene reference and turns :xy-ebene into the localized
						' origin text, giving the single entry that stands for the whole triple.
						pasExpectedData(iExpect) = pasExpectedData(iExpect).Replace(">xy-ebene", "")
						pasExpectedData(iExpect) = pasExpectedData(iExpect).Replace(":xy-ebene", ":" & cad44instance.GetText("BKS_Origin", "Ursprung", "", "", "") )

						' The two followers are blanked so later isEmpty checks skip them and they
						' are never matched or counted.
						pasExpectedData(iExpect+1) = ""
						pasExpectedData(iExpect+2) = ""
					end if
				end if
			next
			
			' Applies the same collapse to the test side, so both sides carry the same normalized
			' form.
			for iTest as integer = 0 To pasTestData.GetUpperBound(0) -2
				If Not cad44instance.isEmpty(pasTestData(iTest)) Then
					if cad44instance.areEqual(pasTestData(iTest),pasTestData(iTest+1).Replace("xz-ebene", "xy-ebene")) _
						And cad44instance.areEqual(pasTestData(iTest), pasTestData(iTest+2).Replace("yz-ebene", "xy-ebene")) then
						cad44instance.DebugMsgBox("UCS-constraint Item: " & pasTestData(iTest) , 3)
						'Normalize UCS-constraint Name
						pasTestData(iTest) = pasTestData(iTest).Replace(";Flush", ";UCS")

						Dim asTemp() as string
						asTemp = pasTestData(iTest).Split(";")
						if not isUserConstraintName (asTemp(0)) then
							pasTestData(iTest) = pasTestData(iTest).Replace( _
								asTemp(0) & ";", cad44instance.GetText("BKS2BKS", "BKS zu BKS", "", "", "") & ";")
						end if

						pasTestData(iTest) = pasTestData(iTest).Replace(">xy-ebene", "")
						pasTestData(iTest) = pasTestData(iTest).Replace(":xy-ebene", ":" & cad44instance.GetText("BKS_Origin", "Ursprung", "", "", "") )
						
						pasTestData(iTest+1) = ""
						pasTestData(iTest+2) = ""
					end if
				end if
			next
		end if
		
		'Find entries which is only several mated by the degluese techniq.
		'there was only a find for inventors degluese search at beginning
		sCompLC = "" 
		sTestLC = "" 
		' Marker that precedes the solution type inside an entry. The loops below swap or remove
		' the word that follows it.
		sTemp = "Mate:" 
		For iTest As Integer = 0 To pasTestData.GetUpperBound(0) 
			' Only unmatched test entries containing Mate: are retried. Undirected and
			' NoSolutionType are removed to give the bare Mate: form, which must equal an expected
			' entry exactly. Example: test c;Mate:UndirectedX becomes c;Mate:X and pairs with an
			' expected c;Mate:X.
			If Not cad44instance.isEmpty(pasTestData(iTest)) And pasTestData(iTest).IndexOf(sTemp) > -1  Then
				sCompLC = pasTestData(iTest) 
				If sCompLC.IndexOf(sTemp & "Undirected") > -1 Then
					sCompLC = sCompLC.Replace(sTemp & "Undirected", sTemp) 
					iIndexExp = Array.IndexOf(pasExpectedData, sCompLC) 
					If iIndexExp > -1 Then 
						pasMatchedData(piFounditems) = pasTestData(iTest) 
						' Only this Undirected branch adds @1/@2/@3 entries to the
						' uncertain-geometry text.
						If pasTestData(iTest).IndexOf ("@1") > -1 _
							Or pasTestData(iTest).IndexOf ("@2") > -1 _
							Or pasTestData(iTest).IndexOf ("@3") > -1 then
							'Collect constraint for special handling 
							psConstraintsWithUncertainGeometry = _
								psConstraintsWithUncertainGeometry & _
								WriteConstraint(pasTestData(iTest), "*", False)
						end if
						pasTestData(iTest) = "" 
						pasInventorConstraintNames (iTest) = ""
						pasExpectedData(iIndexExp) = "" 
						piFounditems +=1
					End If 
				elseIf sCompLC.IndexOf(sTemp & "NoSolutionType") > -1 Then
					sCompLC = sCompLC.Replace(sTemp & "NoSolutionType", sTemp) 
					iIndexExp = Array.IndexOf(pasExpectedData, sCompLC) 
					If iIndexExp > -1 Then 
						pasMatchedData(piFounditems) = pasTestData(iTest) 
						pasTestData(iTest) = "" 
						pasInventorConstraintNames (iTest) = ""
						pasExpectedData(iIndexExp) = "" 
						piFounditems +=1
					End If 
				elseIf sCompLC.IndexOf(sTemp & "Unavailable") > -1 Then
					' For Unavailable, the stripped test form is first looked up directly. Failing
					' that, each unmatched expected entry has each type from asSolutionTypes
					' stripped in turn and is compared with it.
					sCompLC = sCompLC.Replace(sTemp & "Unavailable", sTemp) 
					For iExpect as Integer = 0 To pasExpectedData.GetUpperBound(0)
						If Not cad44instance.isEmpty(pasExpectedData(iExpect)) Then
							' This lookup does not depend on iExpect. It runs at the first
							' non-empty expected entry, and if it fails, the per-type comparison
							' below takes over.
							iIndexExp = Array.IndexOf(pasExpectedData, sCompLC) 
							If iIndexExp > -1 Then 
								pasMatchedData(piFounditems) = pasTestData(iTest) 
								pasTestData(iTest) = "" 
								pasInventorConstraintNames (iTest) = ""
								pasExpectedData(iIndexExp) = "" 
								piFounditems +=1
								' The innermost For here is the iExpect loop, so this leaves it
								' after the direct match.
								Exit For
							End If 
								
							For iLoop2 as Integer = 0 To cad44instance.asSolutionTypes.GetUpperBound(0)
								sTestLC = pasExpectedData(iExpect) 
								sTestLC = sTestLC.Replace(sTemp & cad44instance.asSolutionTypes(iLoop2), sTemp )
								if cad44instance.areEqual(sCompLC , sTestLC) then
									pasMatchedData(piFounditems) = pasTestData(iTest)
									pasTestData(iTest) = ""
									pasInventorConstraintNames (iTest) = ""
									pasExpectedData(iExpect) = ""
									piFounditems+=1
									' Leaves only the solution-type loop. sTestLC stays non-empty,
									' and the check after the loop uses that to leave the iExpect
									' loop as well.
									Exit For
								end if
								' Reset after each failed comparison, so an empty sTestLC after
								' the inner loop means no match.
								sTestLC = ""
							Next
							If Not cad44instance.isEmpty(sTestLC) Then Exit For 
						End If
					Next iExpect 
				end if
			End If 
		Next iTest 

		' Reverse direction. An expected entry marked DoesNotMatter accepts the first test entry
		' that, once its solution type from asSolutionTypes is removed, leaves the same text.
		' Example: expected Mate:DoesNotMatterX matches test Mate:<any listed type>X.
		For iExpect As Integer = 0 To pasExpectedData.GetUpperBound(0) 
			If Not cad44instance.isEmpty(pasExpectedData(iExpect)) And pasExpectedData(iExpect).IndexOf(sTemp) > -1  Then
				sTestLC = pasExpectedData(iExpect) 
				If sTestLC.IndexOf(sTemp & "DoesNotMatter") > -1 Then
					sTestLC = sTestLC.Replace(sTemp & "DoesNotMatter", sTemp) 
					For iTest As Integer = 0 To pasTestData.GetUpperBound(0) 
						For iLoop2 As Integer = 0 To cad44instance.asSolutionTypes.GetUpperBound(0) 
							sCompLC = pasTestData(iTest) 
							sCompLC = sCompLC.Replace(sTemp & cad44instance.asSolutionTypes(iLoop2), sTemp) 
							If cad44instance.areEqual(sCompLC, sTestLC) Then
								pasMatchedData(piFounditems) = pasTestData(iTest) 
								pasTestData(iTest) = "" 
								pasInventorConstraintNames (iTest) = ""
								pasExpectedData(iExpect) = "" 
								piFounditems += 1
								' Leaves the type loop with sCompLC still set. The check after the
								' loop then leaves the test loop too, so each expected entry takes
								' at most one test entry.
								Exit For 
							End If 
							' Cleared on a failed comparison, so the check after the loop only
							' fires on a match.
							sCompLC = "" 
						Next iLoop2 
						If Not cad44instance.isEmpty(sCompLC) Then Exit For 
					Next iTest 
				End If 
			End If 
		Next iExpect 
	End Sub
	
	''' <summary>
	''' Second pass for components left after exact matching. Each expected entry is expanded into
	''' alternative forms built from its colon-separated variants. SomeTimesFlexible entries on
	''' either side get two readings: field 3 set to Flexible, and field 3 emptied. A test entry
	''' equal to any alternative is paired with that expected entry. Returns early once every
	''' expected slot has been matched.
	''' </summary>
	Public Sub SpecialHandlingComponents( _ 
		byRef piFounditems as Integer, _
		byRef pasExpectedData() As String , _
		byRef pasTestData() As String ,  _
		byRef pasMatchedData() As String)
		'--------------------------------------------------------------
		' General Plan
		'   Very special handling for some components
		'
		
		cad44instance.sDebugPlace = "Find entries with replaced components"
		cad44instance.DebugMsgBox(cad44instance.sDebugPlace , 3) 
		Dim sNewValue As String 
		Dim sTemp As String 
		Dim iIndex as integer
		
		' Number of expected slots. Reaching it means no further matches are possible.
		Dim iMaxMatching as integer = pasExpectedData.GetUpperBound(0) + 1

		'Search for all work components with relativ references
		For iExpect as integer = 0 To pasExpectedData.GetUpperBound(0)
			If Not cad44instance.isEmpty(pasExpectedData(iExpect)) Then
				' Entries are semicolon-separated fields, and a field may hold colon-separated
				' variants.
				dim asExpectParts() as string = split(pasExpectedData(iExpect), ";", -1, vbBinaryCompare)
				
				'generate list of alternate expected entries containing relativ references
				dim asExpectAlternativ() as string = asExpectParts(0).Split(":")
				for i as integer = 1 to asExpectParts.GetUpperBound(0)
					dim asTemp() as string = asExpectParts(i).Split(":")
					for j as integer = 0 to asExpectAlternativ.getupperbound(0)
						if j > asTemp.GetUpperBound(0) then
							asExpectAlternativ(j) = asExpectAlternativ(j) & ";" & asTemp(0)
						else
							asExpectAlternativ(j) = asExpectAlternativ(j) & ";" & asTemp(j)
						End if
					Next
				next
				
				for j as integer = 0 to asExpectAlternativ.GetUpperBound(0)
					' The loop bound was fixed when the loop began, so copies appended here are
					' not visited again. Replacing field 3 needs at least four fields.
					If asExpectAlternativ(j).IndexOf("SomeTimesFlexible") > -1 then
						ReDim Preserve asExpectAlternativ(asExpectAlternativ.GetUpperBound(0) + 1)
						'Add component with overwritten relative reference
						dim asPart() as string
						asPart = asExpectAlternativ(j).split(";")
						asPart(3) = ""
						asExpectAlternativ(asExpectAlternativ.GetUpperBound (0)) = _
							Join(asPart, ";")	

						'add component with flexible reference
						asPart(3) = "Flexible"
						asExpectAlternativ(j) = _
							Join(asPart, ";")	
					End If
				next

				'Search for all test components which target one of every expected entry
				For iTest as integer = 0 To pasTestData.GetUpperBound(0)
					If Not cad44instance.isEmpty(pasTestData(iTest)) Then
						' Appending $ before the split always leaves a trailing empty element.
						' With no $ in the entry, the array holds the entry and one empty string.
						dim sTestPart as string = pasTestData(iTest) & "$"
						dim asTestParts() as string = (sTestPart).Split("$")

						' The array is cut to two slots. Slot 0 becomes the Flexible form and slot
						' 1 the form with field 3 emptied.
						If asTestParts(0).IndexOf("SomeTimesFlexible") > -1 then
							ReDim Preserve asTestParts(1)
							'Add component with overwritten relative reference
							dim asPart() as string
							asPart = asTestParts(0).split(";")
							asPart(3) = ""
							asTestParts(asTestParts.GetUpperBound (0)) = _
								Join(asPart, ";")	
	
							'add component with flexible reference
							asPart(3) = "Flexible"
							asTestParts(0) = _
								Join(asPart, ";")	
						End If

						'Search for possible alternatives
						For j as integer = 0 to asTestParts.GetUpperBound(0) 
							' Needs an exact, case-sensitive equality with one of the expected
							' alternatives.
							If Array.indexOf(asExpectAlternativ, asTestParts(j)) > -1 Then
								cad44instance.DebugMsgBox("Matching Item: " & pasTestData(iTest), 3) 
								sNewValue = "" 
								pasMatchedData(piFounditems) = pasTestData (iTest)
								pasTestData(iTest) = "" 
								pasExpectedData(iExpect) = "" 
								piFounditems += 1

								If piFounditems = iMaxMatching then 
									Return
								End If

								Exit For
							End If
						Next
						' This expected entry is now consumed, so the remaining test entries are
						' skipped for it.
						if cad44instance.isEmpty(pasExpectedData(iExpect)) then exit for
					End If 
				next
			End If 
		Next iExpect 
		
		'There could be double components with SomeTimesFlexibleSTEP with rotation an without rotation. Search for them.
		For iTest as integer = 0 To pasTestData.GetUpperBound(0)
			If Not cad44instance.isEmpty(pasTestData(iTest)) Then
				' Remaining test entries whose field 3 is SomeTimesFlexible are tried first
				' against an expected entry with field 3 Flexible, then against one with field 3
				' empty. Both lookups run, so one test entry can pair with two expected entries,
				' each counted. Here the expected entry, not the test entry, is stored as matched.
				dim asParts() as string = split(pasTestData(iTest), ";", -1, vbBinaryCompare)
				If cad44instance.areEqual(asParts(3), "SomeTimesFlexible") then
					asParts(3) = "Flexible"
					sNewValue = Join(asParts, ";")
					iIndex = array.indexOf(pasExpectedData, sNewValue)
					if iIndex <> -1 then
						cad44instance.DebugMsgBox("Matching Item: " & pasExpectedData(iIndex), 3) 
						sNewValue = "" 
						pasMatchedData(piFounditems) = pasExpectedData(iIndex)
						pasExpectedData(iIndex) = "" 
						pasTestData(iTest) = "" 
						piFounditems += 1

						If piFounditems = iMaxMatching then 
							Return
						End If
					end if

					asParts(3) = "" 
					sNewValue = Join(asParts, ";")

					iIndex = array.indexOf(pasExpectedData, sNewValue)
					if iIndex <> -1 then
						cad44instance.DebugMsgBox("Matching Item: " & pasExpectedData(iIndex), 3) 
						sNewValue = "" 
						pasMatchedData(piFounditems) = pasExpectedData(iIndex)
						pasExpectedData(iIndex) = "" 
						pasTestData(iTest) = "" 
						piFounditems += 1

						If piFounditems = iMaxMatching then 
							Return
						End If
					end if
				end if
			end if
		next
	End Sub
	
	
	'Handle special case Workpoint, WorkAxis, WorkPlane
	Public Function SpecialHandlingConstElem( _ 
		byRef piFounditems as Integer, _
		byRef pasExpectedData() As String , _
		byRef pasTestData() As String ,  _
		byRef pasMatchedData() As String) as String
		'--------------------------------------------------------------
		' General Plan
		'   if the number of similar reference components is equal but the exact numbers 
		'  are different
		'
		cad44instance.sDebugPlace = "Find work components with different numbering"
		' Matches work points, axes and planes by count rather than by name, and only when
		' bWorkElementsDiffNumMatched is set. When a type's unmatched expected and test entries
		' are equally many, all of them are taken as matched. The returned report lists the
		' expected and found names; it is empty when no type qualified.
		cad44instance.DebugMsgBox(cad44instance.sDebugPlace , 3)
		Dim sTest As String 
		Dim sCompare As String 
		Dim sMatchReport as string = ""
		' Per-type tallies: +1 for each expected entry, -1 for each test entry, and
		' +ciScoringOneItemEqual when a name does not start with its type. Zero means equal
		' counts.
		Dim iPA as integer = 0
		Dim iWA as integer = 0
		Dim iWP as integer = 0
		' Flags record that the type occurred at all, so a zero tally caused by no entries
		' triggers nothing.
		Dim bistPunkteingetragen as Boolean = False
		Dim bistAchseneingetragen as Boolean = False
		Dim bistEbeneneingetragen as Boolean = False
		
		if cad44instance.bWorkElementsDiffNumMatched then
		
			'Count all expacted work elements
			For iExpect as integer = 0 To pasExpectedData.GetUpperBound(0)
				If Not cad44instance.isEmpty(pasExpectedData(iExpect)) Then
					dim asParrams as String() = split(pasExpectedData(iExpect), ";", -1, vbBinaryCompare)
					if asParrams.GetUpperBound(0) > 0 then
						sTest = asParrams(0).ToLower()
						sCompare = asParrams(1).ToLower()
						' Field 0 is the element name and field 1 its type, both lower-cased.
						' Example: arbeitspunkt3;arbeitspunkt counts 1, while mitte;arbeitspunkt
						' adds 10000.
						If sTest.StartsWith ( sCompare) Then
							Select case sCompare
								case "arbeitspunkt" 
									iPA += 1
									bistPunkteingetragen = True 
								case "arbeitsachse" 
									iWA += 1
									bistAchseneingetragen = True 
								case "arbeitsebene"
									iWP += 1
									bistEbeneneingetragen = True 
							end select
						else
							Select case sCompare
								case "arbeitspunkt" 
									iPA += ciScoringOneItemEqual
									bistPunkteingetragen = True 
								case "arbeitsachse" 
									iWA += ciScoringOneItemEqual
									bistAchseneingetragen = True 
								case "arbeitsebene"
									iWP += ciScoringOneItemEqual
									bistEbeneneingetragen = True 
							end select
						End if
					End if
				End If
			Next

			'Count all work elements in test
			For iTest as Integer = 0 To pasTestData.GetUpperBound(0)
				If Not cad44instance.isEmpty(pasTestData(iTest)) And pasTestData(iTest) IsNot Nothing Then
					dim asParrams as String() = split(pasTestData(iTest), ";", -1, vbBinaryCompare)
					sTest = asParrams(0).ToLower()
					sCompare = asParrams(1).ToLower()
					' Example: two expected and two test work points give 2 - 2 = 0, which
					' qualifies the type.
					If sTest.StartsWith ( sCompare) Then
						Select case sCompare
							case "arbeitspunkt" 
								iPA -= 1
								bistPunkteingetragen = True 
							case "arbeitsachse" 
								iWA -= 1
								bistAchseneingetragen = True 
							case "arbeitsebene" 
								iWP -= 1
								bistEbeneneingetragen = True 
						end select
					else
						Select case sCompare
							case "arbeitspunkt" 
								iPA += ciScoringOneItemEqual
								bistPunkteingetragen = True 
							case "arbeitsachse" 
								iWA += ciScoringOneItemEqual
								bistAchseneingetragen = True 
							case "arbeitsebene" 
								iWP += ciScoringOneItemEqual
								bistEbeneneingetragen = True 
						end select
					End if
				End If
			Next

			' Expected work points are blanked and listed through ComponentToUpper. Test work
			' points are moved into pasMatchedData and listed through LowerToUser.
			If iPA = 0 And bistPunkteingetragen Then 
				sMatchReport &= cad44instance.GetText("Matching_No_WorkPoints", "Matchende Anzahl von Arbeitspunkten gefunden" & vbCrLf & vbCrLf, "", "", "")
				sMatchReport &= "    " & cad44instance.GetText("Expected", "Erwartet:", "", "", "") 
				For iExpect As Integer = 0 To pasExpectedData.GetUpperBound(0) 
					If Not cad44instance.isEmpty(pasExpectedData(iExpect)) AndAlso pasExpectedData(iExpect).IndexOf(";") > -1 Then 
						Dim asParrams As String() = Split(pasExpectedData(iExpect), ";", -1, vbBinaryCompare) 
						sCompare = asParrams(1).ToLower()
						If cad44instance.areEqual (sCompare ,  "arbeitspunkt") Then
							pasExpectedData(iExpect) = "" 
							sMatchReport = sMatchReport & "  " & cad44instance.ComponentToUpper(asParrams(0), "?")
						End If 
					End If 
				Next iExpect 

				sMatchReport &= vbCrLf & vbCrLf & "    " & cad44instance.GetText("Found", "Gefunden:", "", "", "") 
				For iTest As Integer = 0 To pasTestData.GetUpperBound(0) 
					If Not cad44instance.isEmpty(pasTestData(iTest)) Then 
						Dim asParrams As String() = Split(pasTestData(iTest), ";", -1, vbBinaryCompare) 
						sCompare = asParrams(1).ToLower()
						If cad44instance.areEqual (sCompare , "arbeitspunkt") Then
							' The test entries go into pasMatchedData, and piFounditems grows by
							' their count, which equals the number of expected entries removed.
							pasMatchedData(piFounditems) = pasTestData(iTest) 
							pasTestData(iTest) = "" 
							sMatchReport &= "  " & cad44instance.LowerToUser(asParrams(0))
							piFounditems +=1
						End If 
					End If 
				Next iTest 
				sMatchReport &= vbCrLf & vbCrLf 
			End If 

			' Same procedure for work axes.
			If iWA = 0 And bistAchseneingetragen Then 
				sMatchReport &= cad44instance.GetText("Matching_No_WorkAxises", "Matchende Anzahl von Arbeitsachsen gefunden" & vbCrLf & vbCrLf, "", "", "")
				sMatchReport &= "    " & cad44instance.GetText("Expected", "Erwartet:", "", "", "") 
				For iExpect As Integer = 0 To pasExpectedData.GetUpperBound(0) 
					If Not cad44instance.isEmpty(pasExpectedData(iExpect)) AndAlso pasExpectedData(iExpect).IndexOf(";") > -1 Then 
						Dim asParrams As String() = Split(pasExpectedData(iExpect), ";", -1, vbBinaryCompare) 
						sCompare = asParrams(1).ToLower()
						If cad44instance.areEqual (sCompare ,  "arbeitsachse") Then
							pasExpectedData(iExpect) = "" 
							sMatchReport = sMatchReport & "  " & cad44instance.ComponentToUpper(asParrams(0), "?")
						End If 
					End If 
				Next iExpect 

				sMatchReport &= vbCrLf & vbCrLf & "    " & cad44instance.GetText("Found", "Gefunden:", "", "", "") 
				For iTest As Integer = 0 To pasTestData.GetUpperBound(0) 
					If Not cad44instance.isEmpty(pasTestData(iTest)) Then 
						Dim asParrams As String() = Split(pasTestData(iTest), ";", -1, vbBinaryCompare) 
						sCompare = asParrams(1).ToLower()
						If cad44instance.areEqual (sCompare , "arbeitsachse") Then
							pasMatchedData(piFounditems) = pasTestData(iTest) 
							pasTestData(iTest) = "" 
							sMatchReport &= "  " & cad44instance.LowerToUser(asParrams(0))
							piFounditems +=1
						End If 
					End If 
				Next iTest 
				sMatchReport &= vbCrLf & vbCrLf 
			End If

			' Same procedure for work planes. Note that the default Found text here carries an
			' extra line break.
			If iWP = 0 And bistEbeneneingetragen Then 
				sMatchReport &= cad44instance.GetText("Matching_No_WorkPlanes", "Matchende Anzahl von Arbeitsebenen gefunden" & vbCrLf & vbCrLf, "", "", "")
				sMatchReport &= "    " & cad44instance.GetText("Expected", "Erwartet:", "", "", "") 
				For iExpect As Integer = 0 To pasExpectedData.GetUpperBound(0) 
					If Not cad44instance.isEmpty(pasExpectedData(iExpect)) AndAlso pasExpectedData(iExpect).IndexOf(";") > -1 Then 
						Dim asParrams As String() = Split(pasExpectedData(iExpect), ";", -1, vbBinaryCompare) 
						sCompare = asParrams(1).ToLower()
						If cad44instance.areEqual (sCompare ,  "arbeitsebene") Then
							sMatchReport = sMatchReport & "  " & cad44instance.ComponentToUpper(asParrams(0), "?")
							pasExpectedData(iExpect) = "" 
						End If 
					End If 
				Next iExpect 

				sMatchReport &= vbCrLf & vbCrLf & "    " & cad44instance.GetText("Found", "Gefunden:" & vbCrLf, "", "", "") 
				For iTest As Integer = 0 To pasTestData.GetUpperBound(0) 
					If Not cad44instance.isEmpty(pasTestData(iTest)) Then 
						Dim asParrams As String() = Split(pasTestData(iTest), ";", -1, vbBinaryCompare) 
						sCompare = asParrams(1).ToLower()
						If cad44instance.areEqual (sCompare , "arbeitsebene") Then
							pasMatchedData(piFounditems) = pasTestData(iTest)
							pasTestData(iTest) = "" 
							piFounditems +=1
							sMatchReport &= "  " & cad44instance.LowerToUser(asParrams(0))
						End If 
					End If 
				Next iTest 
				sMatchReport &= vbCrLf & vbCrLf 
			End If
	End if
		Return sMatchReport 
	End Function
	
	''' <summary>
	''' Dispatches on the exact kind string to the matching special pass; unknown kinds go straight
	''' to compaction. Afterwards all four arrays have their empty entries moved to the end, keeping
	''' the filled slots at the front. Only the ConstElem pass produces report text.
	''' </summary>
	Public Function  SpecialHandling(psKind as String, byRef piFounditems as Integer, _
			byRef pasExpectedData() As String , byRef pasTestData() As String ,  _
			byRef pasMatchedData() As String, ByRef pasInventorConstraintNames() As String, _
			byref psConstraintsWithUncertainGeometry as string) As String
		Dim sMatchReport as String = ""

		Select case psKind
			case "Constraint"
				SpecialHandlingConstraints (piFounditems, pasExpectedData, pasTestData, pasMatchedData, _
					pasInventorConstraintNames, psConstraintsWithUncertainGeometry)
			case "Component"
				SpecialHandlingComponents (piFounditems, pasExpectedData, pasTestData, pasMatchedData)
			case "ConstElem"		
				sMatchReport = SpecialHandlingConstElem (piFounditems, pasExpectedData, pasTestData, pasMatchedData)
			case else
		End Select

		'Fill all moved engtries with ""
		cad44instance.MoveEmptyEntriesToEnd(pasExpectedData)			
		cad44instance.MoveEmptyEntriesToEnd(pasTestData)			
		cad44instance.MoveEmptyEntriesToEnd(pasMatchedData)			
		cad44instance.MoveEmptyEntriesToEnd(pasInventorConstraintNames)			
		return sMatchReport
	End Function

	''' <summary>
	''' Returns False for files that isDerivatedFile rejects. Returns True when the normalized base
	''' name has no end-version suffix. Otherwise the character codes of the file name's derivative
	''' character and the suffix are compared.
	''' </summary>
	Public Function isNotPreviousVersion(psActualFile as string) As Boolean
		'-----------------------------------------------------------------------------------
		'General Plan
		'  Only one version can be changed. If the file ist not of the highest version available
		' it should not be written.
		
		Dim sNormFile as String
		Dim sEndVersion as string
		Dim sActualVersion as String
		Dim iFileNameVersionAsc as integer 
		Dim iBaseVersionAsc as integer
		Dim iGivenVersionAsc as integer
		
		If Not cad44instance.isDerivatedFile (psActualFile) Then
			return False
		end if

		'Determine version modified by suffix
		sNormFile = cad44instance.GetNormalizedFileName (psActualFile)
		
		'Determine only suffix version
		sEndVersion = cad44instance.EndVersion (cad44instance.GetBasicFileName(sNormFile,True))

		If cad44instance.isEmpty(sEndVersion) then 
			return true
		else
			'For the time beeing I support only one change
			iFileNameVersionAsc = asc(cad44instance.DetermineDerivateChar(sNormFile, "_", ""))
			iBaseVersionAsc = 96
			iGivenVersionAsc = asc(sEndVersion)
			' False only when the derivative code is above 96 and below the suffix code. Example:
			' derivative b (98) with suffix c (99) gives False, while derivative c with suffix c
			' gives True.
			if iBaseVersionAsc < iFileNameVersionAsc And iFileNameVersionAsc < iGivenVersionAsc then
				return False
			else
				return True
			end if
		end If
	End Function

#End Region '-------------------------------------------------------------------------

End Class

End Namespace
