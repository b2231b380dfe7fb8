Option Compare Text
Partial Public Class ALTEREL
#Region "global Vars"

#Region "global Constants"

#End Region

#Region "global Kurs in Bearbeitung"

#End Region

#Region "global Projects"

#End Region

    ''' <summary>
    ''' Reads every section name of the INI file through GetPrivateProfileSectionNames into a
    ''' 131072-character unmanaged ANSI buffer, which is freed right after it is copied. The API
    ''' returns the count of characters written, not counting the final terminator, so the copied
    ''' text is the names each followed by a null. Splitting on null therefore leaves one empty
    ''' element at the end: "A\0B\0" with a count of 4 gives {"A","B",""}.
    ''' </summary>
    Public Function INI_ReadSections(inipath As String) As String()
        Dim nullPointer As IntPtr = Runtime.InteropServices.Marshal.StringToHGlobalAnsi(New String(vbNullChar, 131072))
        Dim returnSize As Integer = GetPrivateProfileSectionNames(nullPointer, 131072, inipath)
        ' The buffer must be copied into a managed string before FreeHGlobal runs, because the
        ' pointer is invalid after that call.
        Dim ini_valueTMP As String = Runtime.InteropServices.Marshal.PtrToStringAnsi(nullPointer, returnSize)
        Runtime.InteropServices.Marshal.FreeHGlobal(nullPointer)
        Return Split(ini_valueTMP, vbNullChar)
    End Function
    Public WithEvents UpDownLoader As Net.WebClient

    ''' <summary>
    ''' Builds the key list from INI_ReadSection's entries. That array always has one extra slot at
    ''' its upper bound, so the result is sized and looped one element short. For
    ''' {"a=1","b=2",Nothing}, the upper bound is 2, sKeys gets indices 0..1, and the result is
    ''' {"a","b"}.
    ''' </summary>
    Public Function INI_ReadSectionKeys(sSection As String, sIniFile As String) As String()
        Dim sTemp As String()
        sTemp = INI_ReadSection(sSection, sIniFile)
        Dim sKeys(sTemp.GetUpperBound(0) - 1) As String
        For i As Integer = 0 To sTemp.GetUpperBound(0) - 1
            ' An entry without "=" is kept whole, including the trailing null character that
            ' INI_ReadSection leaves on each entry. An entry with "=" is cut just before the first
            ' "=".
            If sTemp(i).IndexOf("=") = -1 Then
                sKeys(i) = sTemp(i)
            Else
                sKeys(i) = Left(sTemp(i), sTemp(i).IndexOf("="))
            End If
        Next
        Return sKeys
    End Function
    ''' <summary>
    ''' The value is read into a 1024-space buffer, and only the first Ergebnis characters, the
    ''' count the API reports as copied, are returned. A stored "abc" comes back as "abc", with none
    ''' of the padding. A missing key yields sDefault.
    ''' </summary>
    Public Function INI_ReadValue(sSection As String, sKey As String, sDefault As String, sFile As String) As String
        Dim strWert As String
        strWert = Space(1024)
        Dim Ergebnis As Integer
        Ergebnis = GetPrivateProfileString(sSection, sKey, sDefault, strWert, strWert.Length, sFile)
        Return strWert.Substring(0, Ergebnis)
    End Function
    ''' <summary>
    ''' Reads from the environment-specific section, section name plus "-" plus sCourseEnvironment.
    ''' For example "Paths" with environment "Test" reads "Paths-Test". %VAR% references are
    ''' expanded first, and then the csInventorReleaseReplace placeholder is replaced with
    ''' sInventorRelease.
    ''' </summary>
    Public Function INI_ReadValueEnvironment(psSection As String, psKey As String, psDefault As String, psFile As String) As String
        Dim sValue As String
        sValue = INI_ReadValue(psSection & "-" & sCourseEnvironment, psKey, psDefault, psFile)
        sValue = System.Environment.ExpandEnvironmentVariables(sValue)
        sValue = sValue.Replace(csInventorReleaseReplace, sInventorRelease)
        Return sValue
    End Function
    Public Function INI_ReadBoolValueEnvironment(psSection As String, psKey As String, psDefault As String, psFile As String) As String
        Return INI_ReadBoolValue(psSection & "-" & sCourseEnvironment, psKey, psDefault, psFile)
    End Function
    Public Function INI_WriteValueEnvironment(psSection As String, psKey As String, psValue As String, psFile As String) As Boolean
        Return INI_WriteValue(psSection & "-" & sCourseEnvironment, psKey, psValue, psFile)
    End Function
    ''' <summary>
    ''' Returns True only when areEqual matches the stored text, or sDefault when the key is absent,
    ''' to "Y". This is the counterpart of INI_WriteBoolValue, which writes "Y" or "N".
    ''' </summary>
    Public Function INI_ReadBoolValue(sSection As String, sKey As String, sDefault As String, sFile As String) As Boolean
        Dim strWert As String
        strWert = INI_ReadValue(sSection, sKey, sDefault, sFile)
        Return areEqual(strWert, "Y")
    End Function
    ''' <summary>
    ''' Picks one zero-based field out of a delimited INI value. The delimiter defaults to ";" when
    ''' none is given. For "a;b;c", parameter 1 gives "b", and parameter 3 gives "" because the
    ''' upper bound 2 is below 3.
    ''' </summary>
    Public Function GetIniParameter(sIniValue As String, iParameter As Integer, Optional psDelimiter As String = "") As String
        Dim asIniValues As String()
        If isEmpty(psDelimiter) Then psDelimiter = ";"
        asIniValues = Split(sIniValue, psDelimiter)
        If asIniValues.GetUpperBound(0) < iParameter Then
            Return ""
        Else
            Return asIniValues(iParameter)
        End If
    End Function
    ''' <summary>
    ''' Same field selection as GetIniParameter. An out-of-range index returns False instead of "".
    ''' A field in range is True only when areEqual matches it to "Y".
    ''' </summary>
    Public Function GetIniParameterBool(sIniValue As String, iParameter As Integer, Optional psDelimiter As String = "") As Boolean
        Dim asIniValues As String()
        If isEmpty(psDelimiter) Then psDelimiter = ";"
        asIniValues = Split(sIniValue, psDelimiter)
        If asIniValues.GetUpperBound(0) < iParameter Then
            Return False
        Else
            Return areEqual(asIniValues(iParameter), "Y")
        End If
    End Function
    Public Function INI_ReadValueParameter(sSection As String, sKey As String, iParameter As Integer, psDefault As String, sFile As String) As String
        Dim strWert As String
        strWert = INI_ReadValue(sSection, sKey, psDefault, sFile)
        Return GetIniParameter(strWert, iParameter, "")
    End Function
    Public Function INI_WriteValue(sSection As String, sKey As String, sValue As String, sFile As String) As Boolean
        Return WritePrivateProfileString(sSection, sKey, sValue, sFile)
    End Function
    Public Function INI_WriteBoolValue(psSection As String, psKey As String, psBoolValue As Boolean, psFile As String) As Boolean
        Dim sValue As String

        If psBoolValue Then
            sValue = "Y"
        Else
            sValue = "N"
        End If

        Return WritePrivateProfileString(psSection, psKey, sValue, psFile)
    End Function
    Public Function INI_WriteBoolValueEnvironment(psSection As String, psKey As String, psBoolValue As Boolean, psFile As String) As String
        Return INI_WriteBoolValue(psSection & "-" & sCourseEnvironment, psKey, psBoolValue, psFile)
    End Function

    ''' <summary>
    ''' Passing Nothing as the value makes WritePrivateProfileString remove the key, not write an
    ''' empty value.
    ''' </summary>
    Public Function INI_DeleteValue(sSection As String, sKey As String, sFile As String) As Boolean
        Return WritePrivateProfileString(sSection, sKey, Nothing, sFile)
    End Function
    ''' <summary>
    ''' Returns the section's entries as "key=value" strings, each still ending with its null
    ''' character. A first pass counts nulls to size the array, and a second pass cuts the buffer at
    ''' each null. The array's last slot stays Nothing, because the count includes the section's
    ''' closing null, which is not stored.
    ''' </summary>
    Public Function INI_ReadSection(sSection As String, sFile As String) As String()
        Dim cMaxSectionlaenge As Integer
        Dim strWert As String
        Dim bEof As Boolean
        Dim ret As Integer
        Dim sChar As Char
        Dim _i As Integer
        Dim strZw As String
        Dim indexNullZeichen As Integer
        Dim arrValues(1) As String
        cMaxSectionlaenge = 131072

        'Wasserzeichen definieren
        strWert = Space(cMaxSectionlaenge)

        ret = cMaxSectionlaenge
        ret = GetPrivateProfileSection(sSection, strWert, ret, sFile)

        _i = 0
        indexNullZeichen = 0

        ' First pass: counts every null in the whole 131072-character buffer, not just up to the
        ' returned length. For "a=1\0b=2\0\0" the count is 3, so arrValues gets indices 0..2.
        Do While _i < cMaxSectionlaenge
            Try
                If Asc(strWert(_i)) = 0 Then
                    indexNullZeichen = indexNullZeichen + 1
                End If
            Catch ex As Exception
                CAD44MessageBox("An error occurred" & vbNewLine _
                  + "This error occures in most cases if Beta support for Unicode is activate in Windows.10" & vbNewLine _
                  + "Please ask for help to switch is off" & vbNewLine _
                  + vbNewLine _
                  + "Section: " & sSection _
                  + "File: " & sFile _
                  + vbNewLine _
                  + "strWert: " & strWert & vbNewLine _
                  + "_i: " & _i, 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")

            End Try

            _i = _i + 1
        Loop

        ' With no nulls found the count is 0, and this produces an empty array whose upper bound
        ' is -1.
        ReDim arrValues(indexNullZeichen - 1)
        bEof = True

        _i = 0
        indexNullZeichen = 0
        strZw = ""

        ' Second pass: characters are collected, including the null, until a null ends an entry. A
        ' null arriving when strZw holds only that null, as with the second null of a double null,
        ' ends the scan. The scan also ends when the index reaches the buffer length.
        Do While bEof
            sChar = strWert.Chars(_i)
            _i = _i + 1

            If _i < strWert.Length Then
                strZw = strZw & sChar
                Try
                    If Asc(sChar) = 0 Then
                        ' strZw already contains the null at this point, so a length of 1 means an
                        ' empty entry, which marks the section's end.
                        If strZw.Length = 0 Or strZw.Length = 1 Then
                            bEof = False
                        Else
                            arrValues(indexNullZeichen) = strZw
                            indexNullZeichen = indexNullZeichen + 1
                        End If
                        strZw = ""
                    End If
                Catch ex As Exception
                    CAD44MessageBox("An error occurred" & vbNewLine _
                  + "This error occures in most cases if Beta support for Unicode is activate in Windows.10" & vbNewLine _
                  + "Please ask for help to switch is off" & vbNewLine _
                  + vbNewLine _
                  + "Section: " & sSection _
                  + "File: " & sFile _
                  + vbNewLine _
                  + "strWert: " & strWert & vbNewLine _
                  + "_i: " & _i, 0, 0, "center", "center", 0, 0, "center", 0, "", "", "", -1, "")
                End Try
            Else
                bEof = False
            End If

        Loop

        Return arrValues

    End Function
    Public Function INI_DeleteSection(sSection As String, sINIFile As String) As Boolean
        Return DeletePrivateProfileSection(sSection, 0, 0, sINIFile)
    End Function
    ''' <summary>
    ''' True when INI_ReadSection's upper bound exceeds 0, meaning at least two nulls were counted.
    ''' A section with one key gives one entry null plus the closing null.
    ''' </summary>
    Public Function INI_ExistsSection(sSection As String, sINIFile As String) As Boolean
        Dim sValues As String()
        Dim ret As Boolean
        sValues = INI_ReadSection(sSection, sINIFile)
        If sValues.GetUpperBound(0) > 0 Then
            ret = True
        Else
            ret = False
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Deletes every key returned by INI_ReadSectionKeys, then reads the keys again. The result is
    ''' True only when that second list has upper bound -1.
    ''' </summary>
    Public Function INI_EmptySection(sSection As String, sIniFile As String) As Boolean
        Dim keys As String()
        keys = INI_ReadSectionKeys(sSection, sIniFile)
        For nKey As Integer = 0 To keys.GetUpperBound(0)
            INI_DeleteValue(sSection, keys(nKey), sIniFile)
        Next
        keys = INI_ReadSectionKeys(sSection, sIniFile)
        Return keys.GetUpperBound(0) = -1
    End Function
    ''' <summary>
    ''' When the source section has no keys, a DUMMY key is written and then deleted in the target
    ''' file. This leaves the section header present there with no keys. Otherwise every key is
    ''' transferred under the same section name. The function returns True in both branches.
    ''' </summary>
    Public Function INI_CopySection(psSection As String, psOldFile As String, psNewFile As String)
        Dim KeysOldFile As String()
        KeysOldFile = INI_ReadSectionKeys(psSection, psOldFile)
        If KeysOldFile.GetUpperBound(0) = -1 Then
            INI_WriteValue(psSection, "DUMMY", "", psNewFile)
            INI_DeleteValue(psSection, "DUMMY", psNewFile)

        Else
            INI_TransferSection(psSection, psOldFile, psSection, psNewFile)
        End If
        Return True
    End Function
    ''' <summary>
    ''' Copies each key of the old section to the new section or file, value by value through
    ''' INI_ReadValue. Each value is therefore subject to that function's 1024-character buffer. A
    ''' missing value is written as "". The function always returns True.
    ''' </summary>
    Public Function INI_TransferSection(psOldSection As String, psOldFile As String, psNewSection As String, psNewFile As String)
        Dim KeysOldFile As String()
        Dim sValue As String
        KeysOldFile = INI_ReadSectionKeys(psOldSection, psOldFile)
        For nKey As Integer = 0 To KeysOldFile.GetUpperBound(0)
            sValue = INI_ReadValue(psOldSection, KeysOldFile(nKey), "", psOldFile)
            INI_WriteValue(psNewSection, KeysOldFile(nKey), sValue, psNewFile)
        Next
        Return True
    End Function
#End Region
#Region "Reporting-Functions"
    ''' <summary>
    ''' StringsRight, StringsLeft and StringsMid pass straight through to the VB Right, Left and Mid
    ''' functions. Mid's start is 1-based: StringsMid("abcdef", 3) gives "cdef".
    ''' </summary>
    Public Function StringsRight(psString As String, piLength As Integer) As String
        Return Right(psString, piLength)
    End Function
    Public Function StringsLeft(psString As String, piLength As Integer) As String
        Return Left(psString, piLength)
    End Function
    Public Function StringsMid(psString As String, piStart As Integer) As String
        Return Mid(psString, piStart)
    End Function
    Public Function StringsMid(psString As String, piStart As Integer, piLength As Integer) As String
        Return Mid(psString, piStart, piLength)
    End Function
    ''' <summary>
    ''' Builds the colon-separated ID used as the section name in the group and reporting files.
    ''' Empty arguments fall back to the globals sClass, sGroup, sPartner and sKurs. psUseClass
    ''' overrides bUseClass, and only the text "true", in any case, counts as true. Class "K1",
    ''' group "G2", member "M3" and course "C4" give "K1:G2:M3:C4" in class mode. Without class
    ''' mode, or when the class is empty, the result is "G2:M3:C4".
    ''' </summary>
    Public Function CourseID(Optional psClassID As String = "", Optional psGroupID As String = "", Optional psMemberID As String = "", Optional psCourse As String = "", Optional psUseClass As String = "") As String
        Dim bUseClassInternal As Boolean
        If isEmpty(psClassID) Then psClassID = sClass
        If isEmpty(psGroupID) Then psGroupID = sGroup
        If isEmpty(psMemberID) Then psMemberID = sPartner
        If isEmpty(psCourse) Then psCourse = sKurs

        If isEmpty(psUseClass) Then
            bUseClassInternal = bUseClass
        Else
            bUseClassInternal = areEqual(psUseClass.ToLower, "true")
        End If
        If bUseClassInternal And Not isEmpty(psClassID) Then
            Return psClassID & ":" & psGroupID & ":" & psMemberID & ":" & psCourse
        Else
            Return psGroupID & ":" & psMemberID & ":" & psCourse
        End If
    End Function
    ''' <summary>
    ''' Reduces a colon-separated course ID to the short form. In class mode the first three parts
    ''' are used as class, group and member. Otherwise the first two are group and member, so
    ''' "G2:M3:C4" gives "G2M3". The ID must have at least that many parts, or the array index
    ''' fails.
    ''' </summary>
    Public Function CourseID2ShortCourseID(psCourseID As String, Optional psUseClass As String = "") As String
        Dim bUseClassInternal As Boolean
        Dim sGroupIDs As String()

        If isEmpty(psUseClass) Then
            bUseClassInternal = bUseClass
        Else
            bUseClassInternal = areEqual(psUseClass.ToLower, "true")
        End If

        sGroupIDs = psCourseID.Split(":")
        If bUseClassInternal Then
            Return ShortCourseID(sGroupIDs(0), sGroupIDs(1), sGroupIDs(2), "TRUE")
        Else
            Return ShortCourseID("", sGroupIDs(0), sGroupIDs(1), "FALSE")
        End If
    End Function
    ''' <summary>
    ''' Concatenates the IDs with no separator, using the same fallbacks and class rule as CourseID.
    ''' For example K1, G2 and M3 give "K1G2M3".
    ''' </summary>
    Public Function ShortCourseID(Optional psClassID As String = "", Optional psGroupID As String = "", Optional psMemberID As String = "", Optional psUseClass As String = "") As String
        Dim bUseClassInternal As Boolean
        If isEmpty(psClassID) Then psClassID = sClass
        If isEmpty(psGroupID) Then psGroupID = sGroup
        If isEmpty(psMemberID) Then psMemberID = sPartner
        If isEmpty(psUseClass) Then
            bUseClassInternal = bUseClass
        Else
            bUseClassInternal = areEqual(psUseClass.ToLower, "true")
        End If
        If bUseClassInternal And Not isEmpty(psClassID) Then
            Return psClassID & psGroupID & psMemberID
        Else
            Return psGroupID & psMemberID
        End If
    End Function
    ''' <summary>
    ''' Valid means exactly four non-empty parts in class mode, and exactly three otherwise. A
    ''' default ID built while sClass is empty has only three parts, so it fails the check in class
    ''' mode.
    ''' </summary>
    Public Function isValidCourseID(Optional psCourseID As String = "", Optional psUseClass As String = "") As Boolean
        Dim bUseClassInternal As Boolean
        Dim sIDs As String()

        If isEmpty(psCourseID) Then psCourseID = CourseID("", "", "", "", "")
        If isEmpty(psUseClass) Then
            bUseClassInternal = bUseClass
        Else
            bUseClassInternal = areEqual(psUseClass.ToLower, "true")
        End If
        sIDs = psCourseID.Split(":")
        If bUseClassInternal Then
            Return sIDs.GetUpperBound(0) = 3 AndAlso isNotEmpty(sIDs(0)) AndAlso isNotEmpty(sIDs(1)) AndAlso isNotEmpty(sIDs(2)) AndAlso isNotEmpty(sIDs(3))
        Else
            Return sIDs.GetUpperBound(0) = 2 AndAlso isNotEmpty(sIDs(0)) AndAlso isNotEmpty(sIDs(1)) AndAlso isNotEmpty(sIDs(2))
        End If
    End Function
    ''' <summary>
    ''' Same composition as CourseID without the member part. "K1:G2:C4" is produced in class mode
    ''' with a class, and "G2:C4" otherwise.
    ''' </summary>
    Public Function CourseGroupID(Optional psClass As String = "", Optional psGroup As String = "", Optional psKurs As String = "", Optional psUseClass As String = "") As String
        Dim bUseClassInternal As Boolean
        If isEmpty(psClass) Then psClass = sClass
        If isEmpty(psGroup) Then psGroup = sGroup
        If isEmpty(psKurs) Then psKurs = sKurs

        If isEmpty(psUseClass) Then
            bUseClassInternal = bUseClass
        Else
            bUseClassInternal = areEqual(psUseClass.ToLower, "true")
        End If
        If bUseClassInternal And Not isEmpty(psClass) Then
            Return psClass & ":" & psGroup & ":" & psKurs
        Else
            Return psGroup & ":" & psKurs
        End If
    End Function
    ''' <summary>
    ''' The GROUPINI_ helpers all work on sGroupIniFile. When the section is "", or Nothing, which
    ''' VB compares equal to "", they use the current CourseID as the section.
    ''' </summary>
    Public Function GROUPINI_ReadValue(sKey As String, sDefault As String, Optional sSection As String = "") As String
        If sSection = "" Then sSection = CourseID("", "", "", "", "")
        Return INI_ReadValue(sSection, sKey, sDefault, sGroupIniFile)
    End Function
    Public Function GROUPINI_WriteValue(sKey As String, strValue As String, Optional sSection As String = "") As Boolean
        If sSection = "" Then sSection = CourseID("", "", "", "", "")
        Return INI_WriteValue(sSection, sKey, strValue, sGroupIniFile)
    End Function
    Public Function GROUPINI_DeleteValue(psKey As String, Optional psSection As String = "") As Boolean
        If psSection = "" Then psSection = CourseID("", "", "", "", "")
        Return INI_DeleteValue(psSection, psKey, sGroupIniFile)
    End Function
    Public Function GROUPINI_ReadSection(Optional sSection As String = "") As String()
        If sSection = "" Then sSection = CourseID("", "", "", "", "")
        Return INI_ReadSection(sSection, sGroupIniFile)
    End Function
    Public Sub GROUPINI_DeleteSection(Optional sSection As String = "")
        If sSection = "" Then sSection = CourseID("", "", "", "", "")
        INI_DeleteSection(sSection, sGroupIniFile)
    End Sub
    Public Function PARTNERINI_WriteValue(sKey As String, strValue As String, Optional sSection As String = "Partner") As Boolean
        Return INI_WriteValue(sSection, sKey, strValue, sPartnerIniFile)
    End Function
    ''' <summary>
    ''' Reads from sReportingFile, using the current course ID as the default section.
    ''' </summary>
    Public Function REPORTING_ReadValue(sKey As String, sDefault As String, Optional psSection As String = "") As String
        If psSection = "" Then psSection = CourseID("", "", "", "", "")
        Return INI_ReadValue(psSection, sKey, sDefault, sReportingFile)
    End Function
    ''' <summary>
    ''' Writes a value to the reporting file, in the course's own section by default. Signing is
    ''' skipped when the section differs from the course ID. A failed write returns False before any
    ''' signing takes place. On success the file is re-signed when signing was requested.
    ''' </summary>
    Public Function REPORTING_WriteValue(psKey As String, psValue As String, Optional bSigningRequired As Boolean = False, Optional psSection As String = "", Optional psSubjectComment As String = "", Optional psCourseID As String = "") As Boolean
        If isEmpty(psCourseID) Then psCourseID = CourseID()
        If isEmpty(psSection) Then
            psSection = psCourseID
        Else
            If areNotEqual(psSection, psCourseID) Then bSigningRequired = False
        End If

        If INI_WriteValue(psSection, psKey, psValue, sReportingFile) = False Then
            Return False
        Else
            If bSigningRequired Then SignReportingFile()
            Return True
        End If
    End Function
    ''' <summary>
    ''' Deletes a key from the reporting file. When pbCheckValidity is set and the current signature
    ''' does not match, the file is first rebuilt through ReBuildReportFile. After a successful
    ''' delete the file is re-signed, but only when the course's own section was touched. It is then
    ''' transferred, with the deleted key passed as the certificates text.
    ''' </summary>
    Public Function REPORTING_DeleteValue(psKey As String, Optional pbTransfer As Boolean = True, Optional psSection As String = "", Optional psSubjectComment As String = "", Optional psCourseID As String = "", Optional pbCheckValidity As Boolean = True) As Boolean
        Dim bSigningRequired As Boolean = True


        If isEmpty(psCourseID) Then psCourseID = CourseID()
        If isEmpty(psSection) Then
            psSection = psCourseID
        Else
            If areNotEqual(psSection, psCourseID) Then bSigningRequired = False
        End If
        ' "And" does not short-circuit, so isValidReportingFile is evaluated even when
        ' pbCheckValidity is False.
        If Not isValidReportingFile(sReportingFile, psCourseID) And pbCheckValidity Then ReBuildReportFile()

        If INI_DeleteValue(psSection, psKey, sReportingFile) = False Then
            Return False
        Else
            If bSigningRequired Then SignReportingFile()
            If pbTransfer Then TransferReportingFile(psSubjectComment, psKey)
            Return True
        End If
    End Function
    Public Function REPORTING_ReadSection(Optional psSection As String = "") As String()
        If psSection = "" Then psSection = CourseID("", "", "", "", "")
        Return INI_ReadSection(psSection, sReportingFile)
    End Function
    ''' <summary>
    ''' Applies the same key extraction as INI_ReadSectionKeys to the reporting file, dropping
    ''' INI_ReadSection's extra last slot. Entries without "=" keep their trailing null.
    ''' </summary>
    Public Function REPORTING_ReadSectionKeys(Optional psSection As String = "") As String()
        If psSection = "" Then psSection = CourseID("", "", "", "", "")
        Dim sTemp As String()
        sTemp = REPORTING_ReadSection(psSection)
        Dim sKeys(sTemp.GetUpperBound(0) - 1) As String
        For i As Integer = 0 To sTemp.GetUpperBound(0) - 1
            If sTemp(i).IndexOf("=") = -1 Then
                sKeys(i) = sTemp(i)
            Else
                sKeys(i) = Left(sTemp(i), sTemp(i).IndexOf("="))
            End If
        Next
        Return sKeys
    End Function
    ''' <summary>
    ''' Like REPORTING_DeleteValue, but for a whole section. The signature check and rebuild happen
    ''' every time, since there is no flag to skip them. The transfer is sent without certificates
    ''' text.
    ''' </summary>
    Public Function REPORTING_DeleteSection(Optional pbTransfer As Boolean = True, Optional psSection As String = "", Optional psSubjectComment As String = "", Optional psCourseID As String = "") As Boolean
        Dim bSigningRequired As Boolean = True
        If isEmpty(psCourseID) Then psCourseID = CourseID("", "", "", "", "")
        If isEmpty(psSection) Then
            psSection = psCourseID
        Else
            If areNotEqual(psSection, psCourseID) Then bSigningRequired = False
        End If
        If Not isValidReportingFile(sReportingFile, psCourseID) Then ReBuildReportFile()

        If INI_DeleteSection(psSection, sReportingFile) = False Then
            Return False
        Else
            If bSigningRequired Then SignReportingFile()
            If pbTransfer Then TransferReportingFile(psSubjectComment)
            Return True

        End If
    End Function
    ''' <summary>
    ''' Sends the reporting file according to iReportTransferMode. Both mailer modes build the same
    ''' mail, differing only in the mailer code returned by translateMailer. Upload mode sends the
    ''' file under its own file name, and only when sReportingFile is set and non-empty. bOK changes
    ''' only in upload mode, so the mailer modes and unknown modes return True.
    ''' </summary>
    Public Function TransferReportingFile(psSubjectComment As String, Optional psCertificates As String = "")
        Dim bOK As Boolean = True
        Select Case iReportTransferMode
            Case ciReportTransferModeStandardMailer
                GenerateMailReportingFile(psSubjectComment, translateMailer(csCommReportTransfer), psCertificates)
            Case ciReportTransferModeCAD44Mailer
                GenerateMailReportingFile(psSubjectComment, translateMailer(csCommReportTransfer), psCertificates)
            Case ciReportTransferModeUpload
                If sReportingFile IsNot Nothing Then
                    If isNotEmpty(sReportingFile) Then
                        bOK = FileUpload(sReportingFile, My.Computer.FileSystem.GetFileInfo(sReportingFile).Name, csCommReportTransfer, "", "")
                    End If
                End If
        End Select
        Return bOK

    End Function
    ''' <summary>
    ''' With bCertificatesShortMail set, the body is just the certificates, with ";" turned into
    ''' line feeds. Otherwise the full reporting file is placed between two marker lines, each
    ''' prefixed with ";". The closing marker follows the file text directly, so it starts a new
    ''' line only when the file ends with a line break.
    ''' </summary>
    Private Sub GenerateMailReportingFile(psSubjectComment As String, piMailerMode As Integer, psCertificates As String)
        Dim sMailBody As String
        Dim sSubject As String

        If bCertificatesShortMail Then
            sMailBody = psCertificates.Replace(";", vbLf)
        Else
            Dim ssTemp As String = ";" & GetText("Mail_Warning", "%%%%%% Diesen Bereich nicht ändern %%%%%%", "", "", "")

            sMailBody = ssTemp & vbLf & My.Computer.FileSystem.ReadAllText(sReportingFile) & ssTemp
        End If

        ' The subject combines the short ID with the comment, for example "G2M3 -
        ' Testatübermittlung (Testat(e) erteilt)".
        sSubject = ShortCourseID() & " - Testatübermittlung (" & psSubjectComment & ")"

        SendMail(sSubject, sMailBody, piMailerMode, csCommReportTransfer, "", "")
    End Sub
    ''' <summary>
    ''' Computes a value with CalcMagicNumberSection for the course's section. The value is stored
    ''' under key Signature in a separate section named "&lt;courseID&gt;-Unterschrift". For course
    ''' "G2:M3:C4" that section is "G2:M3:C4-Unterschrift".
    ''' </summary>
    Public Sub SignReportingFile(Optional psCourseID As String = "")
        Dim iKeyValue As Integer
        If isEmpty(psCourseID) Then psCourseID = CourseID()

        iKeyValue = CalcMagicNumberSection(psCourseID, sReportingFile, psCourseID)
        INI_WriteValue(psCourseID & "-Unterschrift", "Signature", CStr(iKeyValue), sReportingFile)
    End Sub
    ''' <summary>
    ''' A missing signature is read as the default 0 and counts as invalid. Otherwise the value is
    ''' recomputed the same way SignReportingFile computes it, and the two are compared. A stored
    ''' value that is not numeric makes CInt throw.
    ''' </summary>
    Public Function isValidReportingFile(psFile As String, psCourseID As String) As Boolean
        Dim iSignCourse As Integer
        Dim iSignCurrent As Integer
        iSignCourse = CInt(INI_ReadValue(psCourseID & "-Unterschrift", "Signature", CStr(0), psFile))

        If iSignCourse = 0 Then
            Return False
        Else
            iSignCurrent = CalcMagicNumberSection(psCourseID, psFile, psCourseID)
            Return iSignCourse = iSignCurrent
        End If
    End Function
    ''' <summary>
    ''' Checks only that a non-zero signature is present, without recomputing it. A file whose
    ''' content changed after signing still passes this check.
    ''' </summary>
    Public Function isReportingFile(psFile As String, psCourseID As String) As Boolean
        Dim iSignCourse As Integer

        iSignCourse = CInt(INI_ReadValue(psCourseID & "-Unterschrift", "Signature", CStr(0), psFile))

        If iSignCourse = 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Signing comes before the transfer, so the file that is sent already carries the updated
    ''' signature.
    ''' </summary>
    Public Sub SignReportingFileWithTransfer(Optional psCertificates As String = "", Optional psSubjectComment As String = "Testat(e) erteilt")
        SignReportingFile()
        TransferReportingFile(psSubjectComment, psCertificates)
    End Sub
    ''' <summary>
    ''' Pads a number with "0" characters. A number below 100 gets one zero, and a second zero is
    ''' added when the number is also below ciLevenshteinThreshold. For example 7 becomes "007" only
    ''' if 7 is below that threshold as well.
    ''' </summary>
    Public Function LeadingZeroes(iNumber As Integer) As String
        Dim sZeroes As String = ""
        If iNumber < 100 Then sZeroes = sZeroes & "0"
        If iNumber < ciLevenshteinThreshold Then sZeroes = sZeroes & "0"
        Return sZeroes & CStr(iNumber)
    End Function
    ''' <summary>
    ''' Each call advances the shared counter iIniKeyCount before reading. Successive calls
    ''' therefore read csFile followed by consecutive padded numbers, and nothing here resets the
    ''' counter. A missing key yields csNone. The result then passes through
    ''' ReplaceProjectExtension.
    ''' </summary>
    Public Function GetNewFileIniValue(ByVal sSection As String, Optional sFile As String = "") As String
        If isEmpty(sFile) Then
            sFile = sGeneralIniFile
        End If
        iIniKeyCount = iIniKeyCount + 1
        Return ReplaceProjectExtension(INI_ReadValue(sSection, csFile & LeadingZeroes(iIniKeyCount), csNone, sFile))
    End Function
    ''' <summary>
    ''' An iActiveProjectIndex of -1 means no project is selected, and the input is returned
    ''' unchanged. Otherwise csProjectExtensionPlaceholder is replaced with column 11 of the active
    ''' row of asProjects.
    ''' </summary>
    Public Function ReplaceProjectExtension(psInput As String) As String
        If iActiveProjectIndex = -1 Then
            Return psInput
        Else
            Return psInput.Replace(csProjectExtensionPlaceholder, asProjects(iActiveProjectIndex, 11))
        End If
    End Function
#End Region
End Class
