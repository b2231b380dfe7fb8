' Declares the shared vocabulary of the ALTEREL class: text and integer constants for markers,
' separators, file, certificate, exception and fault codes, paths, ini and property names and mode
' numbers. After them come the public instance fields that hold the working state, and Win32
' declarations for profile (ini) files, network paths and windows. Many Private check and project
' constants have a Public field with the same stem (csCheckAuthor and bCheckAuthor, ciWaitForView
' and iWaitForView). Those fields have no initializer, so they start at False, 0 or Nothing, and
' nothing in these declarations copies a constant into a field. Several separators and codes share
' the same text, so the meaning of a character comes from the string it is split on or compared
' with.
Imports System.Globalization
Imports Inventor

Partial Public Class ALTEREL

    ' *****************************************
    '
    '   Bibliothek mit zentralen Elementen für Schnittstellenelemente
    '
    ' *****************************************

    ' Allgemeine technische Begriffe
    Public Const csNone As String = "None"
    ''' <summary>
    ''' csOK and csNotOK are the words that make up the fields of csAllOKCheckString. csNew is the
    ''' upper-case "NEW", so a case-sensitive comparison with "new" or "New" does not match it.
    ''' </summary>
    Public Const csOK As String = "OK"
    Public Const csNotOK As String = "NotOK"
    Public Const csNew As String = "NEW"
    ''' <summary>
    ''' csYes and csNo are the one-letter texts in which every Private check, force and project
    ''' switch further down is written. One of those switches becomes a Boolean only by comparing
    ''' its text with csYes or csNo, and any other letter matches neither.
    ''' </summary>
    Public Const csYes As String = "Y"
    Public Const csNo As String = "N"

    ' Allgemeine möglichst von technischen Begriffen unabhängige Begriffe
    Public Const csTrue As String = "True"
    ''' <summary>
    ''' csTrue and csFalse are spelled the way .NET writes a Boolean as text ("True", "False"), so a
    ''' Boolean converted with ToString equals them under an ordinal, case-sensitive comparison.
    ''' csSK0Entry further down ends with the same word.
    ''' </summary>
    Public Const csFalse As String = "False"
    Public Const csON As String = "ON"
    Public Const csOFF As String = "OFF"
    Public Const csKnown As String = "Known"
    Public Const csWhatEver As String = "WhatEver"
    Public Const csEmpty As String = ""
    Public Const csSpace As String = " "
    ''' <summary>
    ''' The leading "ZZZZ" puts this value after any text that starts with a capital A to Y when a
    ''' list is sorted alphabetically.
    ''' </summary>
    Public Const csNotSetValue As String = "ZZZZ Not Set Value"
    ''' <summary>
    ''' csOptionalEntry, csWorkingIndicator and csSearchAll share the single character "*", and
    ''' csDefaultProject has the same value. A field holding "*" therefore cannot show which of
    ''' these roles it plays; that comes only from where it is read.
    ''' </summary>
    Public Const csOptionalEntry As String = "*"
    Public Const csWorkingIndicator As String = "*"
    Public Const csSearchAll As String = "*"
    ''' <summary>
    ''' csEmptyEntry "?" and csRecurringEntry "!" are also csCAD44FileMiddleSignPlaceHolder and
    ''' csCAD44FileOwnMiddleSign. A search for either character in a name therefore finds the entry
    ''' marker and the middle sign alike.
    ''' </summary>
    Public Const csEmptyEntry As String = "?"
    Public Const csRecurringEntry As String = "!"

    ' Allgemeine Spezialzeichen (sollten nicht in Dateinamen vorkommen)
    Public Const csForbiddenCharacter As String = "@"
    ''' <summary>
    ''' Several markers reuse csForbiddenCharacter: csGroundedSeperator is the same "@",
    ''' csMailSeperator doubles it, and csNoUrl and csErrorField are wrapped in it. Every "@@" also
    ''' contains two single "@", so text holding both has to be split on csMailSeperator before it
    ''' is split on the single character. Otherwise the double separator falls apart into an empty
    ''' field.
    ''' </summary>
    Public Const csGroundedSeperator As String = csForbiddenCharacter 'grounded is in Parameterübergabe
    Public Const csMailSeperator As String = "@@"
    Public Const csProjectExtensionPlaceholder As String = "~PEXT"
    Public Const csNoUrl As String = "@NoUrl@"
    ''' <summary>
    ''' csMappingSeperator is eight characters long, the HTML entity text for a broken bar and not
    ''' the character itself. It only works as a whole-string separator, as with VB's Split
    ''' function; splitting on its first Char would cut at every "&amp;".
    ''' </summary>
    Public Const csMappingSeperator As String = "&brvbar;"
    ''' <summary>
    ''' The parameter separators nest from outside in: ";" first, then ":", then "$". Worked
    ''' through, "a:b$c;d" splits on ";" into "a:b$c" and "d", the first part on ":" into "a" and
    ''' "b$c", and that on "$" into "b" and "c". The outer separator is the same character as
    ''' csSeparatingCharacter and csIniCommentStart, and the inner one equals csIniIDSeperator and
    ''' csInventorCountDelimiter.
    ''' </summary>
    Public Const csInnermostParameterSeperator As String = "$" 'only last level
    Public Const csReplaceChar As String = "%" 'strings containing %whatever% are replaces by whatever (and %-signs in the file need %%)
    Public Const csInnerParameterSeperator As String = ":" 'deeper levels
    Public Const csOuterParameterSeperator As String = ";" 'first level
    Public Const csSeparatingCharacter As String = ";"
    Public Const csIniIDSeperator As String = ":"
    Public Const csIniCommentStart As String = ";"
    Public Const csVersionSeparator As String = "."
    ''' <summary>
    ''' csVersionSeparator and csCertificateTypeSeparator are both ".". Splitting
    ''' csCAD44PropertySetVersionID "1.08" on it gives "1" and "08", and the second part keeps its
    ''' leading zero only while it stays text.
    ''' </summary>
    Public Const csCertificateTypeSeparator As String = "."
    ''' <summary>
    ''' The display separator "_" is the same character as csCAD44FileMiddleSign and as the last
    ''' character of csIgnoreAtEnd.
    ''' </summary>
    Public Const csCertificateDisplaySeparator As String = "_"

    ' begrenzte technische Ausdrücke (Grenzbegriffe)
    Public Const csView As String = "view"
    ''' <summary>
    ''' csView and csHide are lower case, as are the technical words below them. Comparing them with
    ''' mixed-case text needs a case-insensitive option or lower-casing first.
    ''' </summary>
    Public Const csHide As String = "hide"

    ' technische Ausdrücke
    Public Const csInvent As String = "invent"
    ''' <summary>
    ''' csInvent is a prefix of the process names "inventor" and "inventorview" further down, so a
    ''' StartsWith test on it matches both of them as well.
    ''' </summary>
    Public Const csMissing As String = "missing"
    Public Const csInvalid As String = "invalid"
    Public Const csSuppressed As String = "suppressed"
    Public Const csNumeric As String = "numeric"

    ' technische statische Indikatoren
    Public Const csSuppressedIndicator As String = "(!)"
    ''' <summary>
    ''' csErrorField and csCancelMessage hold the same text, so a caller that only sees the returned
    ''' string cannot tell an error from a cancellation. csSuppressedIndicator "(!)" contains
    ''' csRecurringEntry, so a plain search for "!" also hits it.
    ''' </summary>
    Public Const csErrorField As String = "@FEHLER@"
    Public Const csCancelMessage As String = "@FEHLER@"

    ' Elemente für die technische Rolle der Datei im ALTEREL
    Public Const csCAD44FileMiddleSign As String = "_"
    ''' <summary>
    ''' The four middle signs "_", "+", "!" and "?" differ from one another, so one such character
    ''' is enough to tell the plain, optional, own and placeholder roles apart. "+" also appears
    ''' literally inside csAdminCheckFile.
    ''' </summary>
    Public Const csCAD44FileOptionalMiddleSign As String = "+"
    Public Const csCAD44FileOwnMiddleSign As String = "!"
    Public Const csCAD44FileMiddleSignPlaceHolder As String = "?"

    'invent counter
    Public Const csInventorCountDelimiter As String = ":"
    ''' <summary>
    ''' ":" is also csInnerParameterSeperator and csIniIDSeperator, so a count written with it
    ''' inside a parameter string or an ini ID would be split there. csInventorCountDelimiterReplace
    ''' "#" is not used by any separator in this class, though it is the same character as
    ''' csPasswordChar.
    ''' </summary>
    Public Const csInventorCountDelimiterReplace As String = "#"
    Public Const csEndDigitsMarker As String = "§" 'can not use $ in string.replace (it corresponds to end of line)

    ' Zeichen für Folderpaths
    Public Const csFolderSeparator As String = "\"
    ''' <summary>
    ''' csActualPathReference and csProjectPathReference are both ".\", the current directory.
    ''' csGeneralIniFile, csGeneralInstIniFile and csLocalIniFile put it in front of their names,
    ''' giving ".\ALTEREL.ini", ".\CAD44installer.ini" and ".\Testat.ini". Where these resolve
    ''' depends on the process's current directory at the moment they are opened.
    ''' </summary>
    Public Const csActualPathReference As String = ".\"
    ''' <summary>
    ''' csUNCPathStart is two csFolderSeparator characters, so a StartsWith test on
    ''' csFolderSeparator alone is also true for UNC paths. Testing csUNCPathStart first keeps the
    ''' two cases apart.
    ''' </summary>
    Public Const csUNCPathStart As String = "\\"

    ' Paarungen von Zeichenfolgen für Pfade zum Projekt (csProjectPathReference) und im Projektverzeichnis (csProjectPathReference & FileName)
    Public Const csProjectPathReference As String = ".\"

    ' neue Prüffunktionen
    Public Const csDefaultCheckString As String = ";;;"
    ''' <summary>
    ''' csDefaultCheckString and csAllOKCheckString have the same three-field shape separated by
    ''' ";". Split on it, ";;;" gives four empty strings and "OK;OK;OK;" gives "OK", "OK", "OK" and
    ''' a trailing empty string. Both therefore produce the same number of parts and can be compared
    ''' field by field.
    ''' </summary>
    Public Const csAllOKCheckString As String = "OK;OK;OK;" 'um die neue Prüffunktion auch für die alte nutzen zu können

    ' Median-Strings
    Public Const csDoubleUnderscore As String = "__"
    ''' <summary>
    ''' A search for "_" or "-" also finds csDoubleUnderscore and csDoubleMinus. A test that must
    ''' tell the single and the doubled form apart therefore looks for the doubled one first.
    ''' </summary>
    Public Const csDoubleMinus As String = "--"
    ''' <summary>
    ''' csMailLineFeed is the URL percent-encoding of a line feed. It begins with csReplaceChar, so
    ''' text that carries it also looks like the start of a %name% placeholder.
    ''' </summary>
    Public Const csMailLineFeed As String = "%0A"

    ' Wichtige Meldungen
    Public Const csErrorOccurred As String = "Ein Fehler ist aufgetreten"

    ' homeserver Antwort
    Public Const csHTTPTestRequestOK As String = "test=ok"
    ''' <summary>
    ''' csHomeLocale names a culture whose decimal separator is a comma, matching
    ''' csCAD44DecimalSeperator and the text of csSignificantVariation. A CultureInfo built from it,
    ''' which is the type of CAD44culture, reads "0,0001" as one ten-thousandth; a period-decimal
    ''' culture does not read the comma as a decimal point. csLanguages holds the same culture name.
    ''' </summary>
    Public Const csHomeLocale As String = "de-DE"

    ' leere Zeichenfolge
    Public Const csStayEmpty As String = "(Leer)"

    ' prohibitives Element
    Public Const csNoPath As String = "NoPath"

    ' first character in passwords
    Public Const csPasswordChar As String = "#"

    Public Const csVersionWithoutExtension As String = "Main"

    'Grouppath for registration of noncadfiles
    Public Const csGroupPathRootReplace As String = "%Root%"
    ''' <summary>
    ''' These tokens have the %name% shape described at csReplaceChar. By name, %Root%,
    ''' %CompleteGroupPath% and %CompleteHomePath% line up with csGroupPathRoot, csCompleteGroupPath
    ''' and csCompleteHomePath, and %InventorRelease% with csInventorRelease.
    ''' </summary>
    Public Const csCompleteGroupPathReplace As String = "%CompleteGroupPath%"
    Public Const csCompleteHomePathReplace As String = "%CompleteHomePath%"
    Public Const csInventorReleaseReplace As String = "%InventorRelease%"


    ' Elemente für ALTEREL.ini
    Public Const csNextComponentLevelIndicator As String = ">"
    ''' <summary>
    ''' For each element kind there is a German ini section header ending in ":", a German display
    ''' name and an English short name: Komponenten:/Komponente/Component, and likewise for
    ''' construction elements and constraints. The headers end in the same ":" as csIniIDSeperator,
    ''' so splitting a header on it leaves an empty last part.
    ''' </summary>
    Public Const csCAD44ComponentParameter As String = "SK"
    Public Const csCAD44ComponentIniSection As String = "Komponenten:"
    Public Const csCAD44ComponentName As String = "Komponente"
    Public Const csCAD44Component As String = "Component"
    Public Const csCAD44ConstElemIniSection As String = "Konstruktionselemente:"
    Public Const csCAD44ConstElemName As String = "Konstruktionselement"
    Public Const csCAD44ConstElem As String = "ConstElem"
    ''' <summary>
    ''' csCAD44UCS has the same text as csConstraintUCS further down, so a bare "UCS" token can
    ''' stand for either one.
    ''' </summary>
    Public Const csCAD44UCS As String = "UCS"
    Public Const csCAD44Work As String = "Work"
    Public Const csCAD44Feature As String = "Feat"
    Public Const csCAD44Weld As String = "Weld"
    Public Const csCAD44ConstraintIniSection As String = "Beziehungen:"
    Public Const csCAD44ConstraintName As String = "Beziehung"
    Public Const csCAD44Constraint As String = "Constraint"

    ' Elemente zur Erzeugung von Ausnahmen (A1....)
    Public Const csSketchUnderconstrained As String = "S1"
    ''' <summary>
    ''' The S-codes pair up as S1/S2/S5 for sketches and S3/S4/S6 for component sketches, so the
    ''' digit does not rise in one sequence per kind. Each of these codes, and the template,
    ''' derived-part, bounding-box and component-reference codes, is repeated with identical text in
    ''' the csException... block below, so either name compares equal.
    ''' </summary>
    Public Const csSketchUnconsumed As String = "S2"
    Public Const csSketchUnknownStatus As String = "S5"
    Public Const csCompSketchUnderconstrained As String = "S3"
    Public Const csCompSketchUnconsumed As String = "S4"
    Public Const csCompSketchUnknownStatus As String = "S6"
    ''' <summary>
    ''' "WT" is a prefix of "WTO", so a StartsWith or InStr test for csWrongTemplate also matches
    ''' csWrongTemplateWhenOpen. Exact equality, or testing "WTO" first, keeps them apart.
    ''' </summary>
    Public Const csWrongTemplate As String = "WT"
    Public Const csWrongTemplateWhenOpen As String = "WTO"
    Public Const csEmptyTemplate As String = "ET"
    Public Const csDerivedParts As String = "DP"
    Public Const csEmptyBoundingBox As String = "EBB"
    Public Const csComponentReferenceMissing As String = "CRM"
    Public Const csComponentReferenceWrong As String = "CRW"
    ''' <summary>
    ''' Among csExceptionComponent "Comp", csExceptionConstElem "ConstE" and csExceptionConstraint
    ''' "Con", "Con" is a prefix of "ConstE". Only an exact comparison separates constraint entries
    ''' from construction-element entries.
    ''' </summary>
    Public Const csExceptionComponent As String = "Comp"
    Public Const csExceptionConstElem As String = "ConstE"
    Public Const csExceptionConstraint As String = "Con"
    Public Const csExceptionSketchUnderconstrained As String = "S1" 'S_n (n=1 f?r unbestimmte Skizze, gleichartig mit Checkzeichen)
    Public Const csExceptionSketchUnconsumed As String = "S2"
    Public Const csExceptionSketchUnknownStatus As String = "S5"
    Public Const csExceptionCompSketchUnderconstrained As String = "S3"
    Public Const csExceptionCompSketchUnconsumed As String = "S4"
    Public Const csExceptionCompSketchUnknownStatus As String = "S6"
    Public Const csExceptionCompomentReferenceMissing As String = "CRM"
    Public Const csExceptionCompomentReferenceWrong As String = "CRW"
    Public Const csExceptionWrongTemplate As String = "WT" 'W_n (n=1 f?r unbestimmte Vorlage, gleichartig mit Checkzeichen)
    Public Const csExceptionWrongTemplateWhenOpen As String = "WTO"
    Public Const csExceptionEmptyTemplate As String = "ET" 'E_n (n=1 f?r unbestimmte Vorlage, gleichartig mit Checkzeichen)
    Public Const csExceptionDerivedParts As String = "DP"
    ''' <summary>
    ''' csExceptionLastVersion "LV" and csExceptionTolerance "TOL" have no unprefixed counterpart in
    ''' the code list above; they exist only under the csException names.
    ''' </summary>
    Public Const csExceptionLastVersion As String = "LV"
    Public Const csExceptionEmptyBoundingBox As String = "EBB"
    Public Const csExceptionTolerance As String = "TOL"

    Public Const csExceptionalCertificate As String = "Ausnahmetestat"

    'MessageBox numbers
    Public Const ciCAD44MessagButtonOK As Integer = 0
    ''' <summary>
    ''' These numbers are not unique. 0 is both OK and ButtonNone, 1 is OKCancel and Button1, and 2
    ''' is OKCancelRetryIgnore, OKRetryCancel and Button2, so a stored number cannot be turned back
    ''' into one name. OKYesNo is 4, and no constant uses 3.
    ''' </summary>
    Public Const ciCAD44MessagButtonOKCancel As Integer = 1
    Public Const ciCAD44MessagButtonOKCancelRetryIgnore As Integer = 2
    Public Const ciCAD44MessagButtonOKYesNo As Integer = 4
    Public Const ciCAD44MessagButtonOKRetryCancel As Integer = 2
    Public Const ciCAD44MessagButton1 As Integer = 1
    Public Const ciCAD44MessagButton2 As Integer = 2
    Public Const ciCAD44MessagButtonNone As Integer = 0
    'InputBox Return-values
    Public Const ciCAD44InputOK As Integer = 1
    ''' <summary>
    ''' ciCAD44InputOK and ciCAD44InputCancel use the same numbers, 1 and 2, as ciCAD44MessagButton1
    ''' and ciCAD44MessagButton2.
    ''' </summary>
    Public Const ciCAD44InputCancel As Integer = 2

    ' Eigenschaften der Zertifikatstypen
    Public Const csCycleFirst As String = "I"
    ''' <summary>
    ''' The cycles are Roman numerals in which "I" is a prefix of "II" and both are prefixes of
    ''' "III". A StartsWith or Contains test for csCycleFirst is therefore also true for the later
    ''' cycles; exact comparison, or testing "III" before "II" before "I", tells them apart.
    ''' </summary>
    Public Const csCycleSecond As String = "II"
    Public Const csCycleThird As String = "III"

    ''' <summary>
    ''' Certificate type letters overlap with file type letters: "T" is both
    ''' csCertificateTypeParticipant and csFileTypeParticipant, and "C" is both
    ''' csCertificateTypeALTEREL and csFileTypeALTEREL. A single letter has meaning only together
    ''' with the list it was read from.
    ''' </summary>
    Public Const csCertificateTypeVideo As String = "V"
    Public Const csCertificateTypeStructuring As String = "S"
    Public Const csCertificateTypeExercise As String = "E"
    Public Const csCertificateTypeByOther As String = "W"
    Public Const csCertificateTypeParticipant As String = "T"
    Public Const csCertificateTypeGroup As String = "G"
    Public Const csCertificateTypeALTEREL As String = "C"

    ''' <summary>
    ''' File types are single characters: each letter A to Z once, plus the digits 0 to 5 and 7 to
    ''' 9, with 6 unused. A string of type codes can therefore be read one character at a time
    ''' without ambiguity. In an ordinal comparison the digit codes sort before the letters.
    ''' </summary>
    Public Const csFileTypeGeneral As String = "A"
    Public Const csFileTypeOptGroupOCAD44 As String = "B"
    Public Const csFileTypeALTEREL As String = "C"
    Public Const csFileTypeALTEREL2Process As String = "D"
    Public Const csFileTypeOwnOCAD44 As String = "E"
    Public Const csFileTypeOpt2Process As String = "F"
    Public Const csFileTypeGroupWithoutTests As String = "G"
    Public Const csFileTypeGroupWithTests As String = "H"
    Public Const csFileTypeContentCenter As String = "I"
    Public Const csFileTypeGroupOAlterel As String = "J"
    Public Const csFileTypeOptAlterel As String = "K"
    Public Const csFileTypeExcel As String = "L"
    Public Const csFileTypeGroup2Process As String = "M"
    Public Const csFileTypeNotAllowed As String = "N"
    Public Const csFileTypeOptional As String = "O"
    Public Const csFileTypeProject As String = "P"
    Public Const csFileTypeAppOtps As String = "Q"
    Public Const csFileTypeOptOwnOCAD442Process As String = "R"
    Public Const csFileTypeOwnOCAD442Process As String = "S"
    Public Const csFileTypeParticipant As String = "T"
    Public Const csFileTypeOptParticipant As String = "U"
    Public Const csFileTypeTemplate As String = "V"
    Public Const csFileType2Process As String = "W"
    Public Const csFileTypeDebugProject As String = "X"
    Public Const csFileTypeDebugParticipant As String = "Y"
    Public Const csFileTypeDebugGroup As String = "Z"
    Public Const csFileTypeTestAllwaysParticipant As String = "0"
    ''' <summary>
    ''' csPartners "12345" lists csFileTypePartner1 to csFileTypePartner5 in order. For a single,
    ''' non-empty character sType, InStr(csPartners, sType) &gt; 0 is true exactly for those five
    ''' types, and the position equals the partner number: "3" is found at position 3. An empty
    ''' sType would also return 1 and has to be excluded first.
    ''' </summary>
    Public Const csFileTypePartner1 As String = "1"
    Public Const csFileTypePartner2 As String = "2"
    Public Const csFileTypePartner3 As String = "3"
    Public Const csFileTypePartner4 As String = "4"
    Public Const csFileTypePartner5 As String = "5"
    Public Const csFileTypeOptContentCenter As String = "7"
    Public Const csFileTypeOptGroup As String = "8"
    Public Const csFileTypeOptGroupOCAD442Process As String = "9"

    Public Const csLastWrongBoundingBox As String = "LastWrongBoundingBox"

    Public Const csFile As String = "File"
    Public Const csPartners As String = "12345"

    Public Const csGeometryNotDetermined As String = "@"
    Public Const csGeometryOneNotDetermined As String = "@1"
    Public Const csGeometryTwoNotDetermined As String = "@2"
    Public Const csSymmetryGeometryNotDetermined As String = "@3"
    Public Const csEntityMissing As String = "@0"

    ''' <summary>
    ''' csZeroPoint has the layout given by the point delimiters below: csLeftPointDelimiter, three
    ''' coordinates separated by csInnerPointSeparator, then csRightPointDelimiter. For "(1|2|3)",
    ''' removing the outer delimiters and splitting on "|" gives "1", "2" and "3".
    ''' </summary>
    Public Const csZeroPoint As String = "(0|0|0)"

    'Geometry codes
    Public Const csSK0Entry As String = "SK:oE:0 oE:0:True"
    ''' <summary>
    ''' csSK0Entry uses csInnerParameterSeperator, so splitting it on ":" gives five parts: "SK",
    ''' "oE", "0 oE", "0" and "True". The first part is csCAD44ComponentParameter and the last
    ''' equals csTrue. The space inside the third part is not a separator at any nesting level.
    ''' csSK0PostFix starts with csCAD44FileMiddleSign.
    ''' </summary>
    Public Const csSK0PostFix As String = "_SK0"
    Public Const csLeftPointDelimiter As String = "("
    Public Const csInnerPointSeparator As String = "|"
    Public Const csRightPointDelimiter As String = ")"
    ''' <summary>
    ''' csCodeNameSeparator and csDesignInfoSeparator are the same "|" as csInnerPointSeparator. A
    ''' point such as "(1|2|3)" inside a code-name or design-info string would therefore be cut
    ''' apart when that string is split on either of them.
    ''' </summary>
    Public Const csCodeNameSeparator As String = csInnerPointSeparator
    Public Const csDesignInfoSeparator As String = csInnerPointSeparator

    'Unicode Symbole für ALTEREL
    Public Const csPlusMinusSign As Char = "±"c
    ''' <summary>
    ''' The symbol characters are given by code points through ChrW. The certificate markers alias
    ''' them by name: required is csWhiteCircle, given required csBlackSquare, optional
    ''' csWhiteDiamond and given optional csBlackDiamond. Changing one symbol constant therefore
    ''' changes every marker that refers to it.
    ''' </summary>
    Public Const csBlackSquare As Char = ChrW(9632)
    Public Const csWhiteSquare As Char = ChrW(9634)
    Public Const csBlackCircle As Char = ChrW(9679)
    Public Const csWhiteCircle As Char = ChrW(9675)
    Public Const csBlackDiamond As Char = ChrW(9670)
    Public Const csWhiteDiamond As Char = ChrW(9671)
    Public Const csRequiredCertificate As Char = csWhiteCircle
    Public Const csGivenRequiredCertificate As Char = csBlackSquare
    Public Const csOptionalCertificate As Char = csWhiteDiamond
    Public Const csGivenOptionalCertificate As Char = csBlackDiamond
    Public Const csBallotBox As Char = ChrW(9744)
    Public Const csBallotBoxWithCheck As Char = ChrW(9745)
    Public Const csGF As Char = ChrW(132)

    ''' <summary>
    ''' Unlike the String separators above, csCAD44DecimalSeperator is a Char. It is the same comma
    ''' that appears in csSignificantVariation and that the csHomeLocale culture uses as its decimal
    ''' separator.
    ''' </summary>
    Public Const csCAD44DecimalSeperator As Char = ","c

    ' Elemente für alterel.inv und alterel_ttb.inv
    Public Const csDefaultProject As String = "*"
    ''' <summary>
    ''' csDefaultProject "*" is the same text as csSearchAll. The work-element words are lower case
    ''' and all start with csWorkPrefix "arbeits". A StartsWith test on that prefix matches work
    ''' points, axes and planes alike; only the full word tells them apart.
    ''' </summary>
    Public Const csWorkPrefix As String = "arbeits"
    Public Const csWorkPoint As String = "arbeitspunkt"
    Public Const csWorkAxis As String = "arbeitsachse"
    Public Const csWorkPlane As String = "arbeitsebene"
    Public Const csPart As String = "part"
    Public Const csAssembly As String = "assembly"
    ''' <summary>
    ''' These four words are capitalised, unlike the lower-case words above. csFlexible is contained
    ''' in csSomeTimesFlexible, so only an exact comparison separates them.
    ''' </summary>
    Public Const csGrounded As String = "Grounded"
    Public Const csFlexible As String = "Flexible"
    Public Const csSomeTimesFlexible As String = "SomeTimesFlexible"
    Public Const csAdaptive As String = "Adaptive"

    'Zeichenfolgen
    Public Const csDigit As String = "0123456789"
    ''' <summary>
    ''' csIgnoreAtEnd is csDigit plus "_", eleven characters. Used as a trim set, for example
    ''' String.TrimEnd on its character array, it turns "Bracket12_" and "Bracket_2" into "Bracket",
    ''' while "12" becomes empty.
    ''' </summary>
    Public Const csIgnoreAtEnd As String = csDigit & "_"

#Region "ALTEREL-Properites und Propertysets"

#End Region

#Region "Color Constants"

    ''' <summary>
    ''' The colour fields have no initializer, so each holds the default Color value, Color.Empty,
    ''' until it is assigned. They are instance fields, not constants, so every ALTEREL instance
    ''' carries its own set.
    ''' </summary>
    Public colLightNotShown As System.Drawing.Color
    Public colDarkNotShown As System.Drawing.Color

    Public colLightShown As System.Drawing.Color
    Public colDarkShown As System.Drawing.Color

    Public colLightTestNotOK As System.Drawing.Color
    Public colDarkTestNotOK As System.Drawing.Color

    Public colLightTestOK As System.Drawing.Color
    Public colDarkTestOK As System.Drawing.Color

    Public colPartner1 As System.Drawing.Color

    Public colPartner2 As System.Drawing.Color

    Public colPartner3 As System.Drawing.Color

    Public colPartner4 As System.Drawing.Color

    ''' <summary>
    ''' colAufgabeA, colAufgabeT and colAufgabeU carry the same letters as csFileTypeGeneral "A",
    ''' csFileTypeParticipant "T" and csFileTypeOptParticipant "U".
    ''' </summary>
    Public colAufgabeA As System.Drawing.Color

    Public colAufgabeT As System.Drawing.Color

    Public colAufgabeU As System.Drawing.Color

    Public colLektion As System.Drawing.Color

    Public colVorgabe As System.Drawing.Color

    Public colGo As System.Drawing.Color

    Public colStop As System.Drawing.Color

    Public colTutoring As System.Drawing.Color

    Public colErrorText As System.Drawing.Color
    Public colSuccessText As System.Drawing.Color

    ''' <summary>
    ''' acolCertForeColors and acolCertBackColors are one-dimensional and acolButtonColors is
    ''' two-dimensional. All three stay Nothing until dimensioned, so UBound or For Each on them
    ''' before that throws.
    ''' </summary>
    Public acolCertForeColors() As System.Drawing.Color
    Public acolCertBackColors() As System.Drawing.Color

    Public acolButtonColors(,) As System.Drawing.Color

#End Region

#Region "Dateinamensbestandteile"

    ''' <summary>
    ''' These extensions include the leading dot and append directly, as in "ALTEREL" &amp;
    ''' csINIExtension. csInventorPartExtension and the other extension texts further down have no
    ''' dot, so joining those to a base name needs an explicit ".".
    ''' </summary>
    Public Const csINIExtension As String = ".ini"
    Public Const csTXTExtension As String = ".txt"
    Public Const csZIPExtension As String = ".zip"
    Public Const csLOGExtension As String = ".log"
    Public Const csSTPExtension As String = ".stp"
    Private Const csGeneralIniFileName As String = "ALTEREL" & csINIExtension 'kann für alle drei Typen dasselbe sein
    Private Const csGeneralInstIniFileName As String = "CAD44installer" & csINIExtension
    Public Const csCAD44TestFile As String = "Test.ipt"
    ''' <summary>
    ''' csCAD44TestFile and csCAD44DefaultTemplate end in ".ipt", the same text as csPartExtension.
    ''' </summary>
    Public Const csCAD44DefaultTemplate = "default44.ipt"
    ''' <summary>
    ''' csGeneralVersionIniFileName, csGeneralCurrentIniFileName and csParticipantDownloadFileName
    ''' carry no extension, unlike csTeamINIFileName and csSavedComms. They name a file with an
    ''' extension only once one is appended.
    ''' </summary>
    Public Const csGeneralVersionIniFileName As String = "CAD44version"
    Public Const csGeneralCurrentIniFileName As String = "CAD44current"
    Public Const csParticipantDownloadFileName As String = "Download"
    Public Const csTeamINIFileName As String = "Team.ini"
    Public Const csSavedComms As String = "cad44comms.ini"
    ''' <summary>
    ''' csConsecutiveNumberFile evaluates to "CN.ini" at compile time.
    ''' </summary>
    Public Const csConsecutiveNumberFile As String = "CN" & csINIExtension

#End Region

#Region "ALTEREL Dateipfade"

    ' Pfade
    Private Const csGeneralIniFile As String = csActualPathReference _
                                      & csGeneralIniFileName
    Private Const csGeneralInstIniFile As String = csActualPathReference _
                                          & csGeneralInstIniFileName

    ''' <summary>
    ''' The path holds an environment-variable token in %name% form and ends with csFolderSeparator.
    ''' File APIs do not expand such tokens, so it needs expanding first, for example with
    ''' Environment.ExpandEnvironmentVariables. After that a file name can be appended without a
    ''' separator. csLocalGeneralIniFilePath is the same text.
    ''' </summary>
    Public Const csHTHCAD44AppDataPath = "%Appdata%\BRAVIRIA-Soft\ALTEREL_Tools\"

    Public Const csLocalGeneralIniFilePath As String = csHTHCAD44AppDataPath ' enth?lt Admin-Name

    Public Const csCAD44TutorStickFile As String = "Hiwistick44" & csZIPExtension

    Private Const csTutoringEMailAdr As String = "tutoring@support.example"

    ''' <summary>
    ''' The drive-letter paths here and below are fixed at compile time and end with
    ''' csFolderSeparator, so a name is appended without a separator. csGroupPathRoot and
    ''' csCompleteGroupPath hold the same text. csCAD44HomePath, csTutoringDataPath and csSourcePath
    ''' are subfolders of it written out in full, so changing the root does not move them.
    ''' </summary>
    Public Const csCompleteHomePath As String = "H:\" 'Falls ein anderes Vorzeichen als Dateiname weiterverwendet wird, muss hier die Ausnahme ber?cksichtigt werden
    Public Const csLocalIniFileName As String = "Testat" & csINIExtension
    Public Const csAdminModeINIFileName As String = "AdminMode" & csINIExtension
    Private Const csLocalIniFile As String = csActualPathReference _
                                    & "Testat" & csINIExtension
    Private Const csCompleteGroupPath As String = "T:\alterel\" 'pr?fixx durch Vertreterebene "y:" der Verzeichnis?bersetzung (Netzlaufwerke)
    Public Const csGroupPathRoot As String = "T:\alterel\"
    Private Const csDirByVideo As String = "Hubwagen-nach-Videos"
    Private Const csDirByStructuring As String = "Hubwagen-nach-Strukturierungen"
    Private Const csDirByOther As String = "Weiteres"
    Private Const csDirTemplates As String = "Vorlagen44" 'like Template Dir but geometry is to be delivered by participant
    Public Const csDirService As String = "Service44"
    Private Const csDirTransfer As String = "Transfer44"
    Private Const csCAD44StyleLibrary As String = "Farben44.adsklib"
    Public Const csCAD44HomePath As String = "T:\alterel\tools44\" 'f?r neue Transferdateien
    Public Const csTutoringDataPath As String = "T:\alterel\tools44\daten\" 'zum Lesen der allgemeinen ini-Dateien

    'directories on home server
    Public Const csAdminDataPath = "H:\Service44\"

    'ini
    Public Const csResultsIniFileName As String = "Kurstestate-%Kurs%.ini"
    ''' <summary>
    ''' csResultsIniFile and csParticipantIniFile equal csTutoringDataPath followed by
    ''' csResultsIniFileName or csParticipantIniFileName, but they are written as literals rather
    ''' than concatenated. A change to any of those three constants therefore has to be repeated
    ''' here. The %Kurs% token has the csReplaceChar form and lines up by name with sKurs; with
    ''' sKurs = "K7" the results file would end in "Kurstestate-K7.ini".
    ''' </summary>
    Private Const csResultsIniFile As String = "T:\alterel\tools44\daten\Kurstestate-%Kurs%.ini"
    Public Const csParticipantIniFileName As String = "Teilnehmer-%Kurs%.ini"
    Private Const csParticipantIniFile As String = "T:\alterel\tools44\daten\Teilnehmer-%Kurs%.ini"

    'subdirs in home directory
    Public Const csMailSubDir As String = "E-Mails"
    Public Const csTutorSubDir As String = "Betreuer"

    Public Const csTutorUsers As String = "cad44betreuer" 'Gruppe aller annotierter Tutorenkennungen
    Private Const csCAD44AdminProject As String = "ALTEREL"

    Private Const csDirContentCenter As String = "I_Inhaltscenterdateien"

    ' Copy172
    Private Const csCommTestFile As String = "InventorMaterial\Test\ToTest.ipt"

#End Region

#Region "Generelle Variablen"

#End Region

#Region "Konstanten"

#Region "Environment-Entries"

    ' Environment-Entries
    Public Const csEnvironmentSystem As String = "System" 'Element

#End Region

#Region "Project Entries"

    'Project
    Public Const csUseClass As String = "Y"
    ''' <summary>
    ''' The project defaults are csYes/csNo text, and most have a Boolean field of the same stem
    ''' below, such as bUseClass or bLANInstallation, which starts as False. csHardSoftWareCheck is
    ''' one text for the two fields bHardWareCheck and bSoftWareCheck. Of the Y/N entries here, only
    ''' csCreateAddinDir, csOpen2Explorers, csOpen2ExplorersCheck, csOpenViewer,
    ''' csContentCenterFilesChecked, csShowErrorValuesToAll, csShowVisualCheckCheckBoxToAll and
    ''' csShortCourseIDIsUserName are "N".
    ''' </summary>
    Public Const csCertificatesShortMail As String = "Y"
    Public Const csLANInstallation As String = "Y"
    Public Const csUpdateCAD44INI As String = "Y"
    Public Const csIDClassGroupPartnerScheme As String = "Y"
    Public Const csInitCheck As String = "Y"
    Public Const csCreateAddinDir As String = "N"
    Public Const csConsecutiveNumberCheck As String = "Y"
    Public Const csHardSoftWareCheck As String = "Y"
    Private Const csClassRoom As String = "Y"
    Private Const csOpen2Explorers As String = "N"
    Private Const csOpen2ExplorersCheck As String = "N"
    ''' <summary>
    ''' csOpen2ExplorersTool is csCAD44classroomTool plus ".exe" written out, so the two stay in
    ''' step only when both are changed.
    ''' </summary>
    Private Const csOpen2ExplorersTool As String = "cad44classroom.exe"

    Private Const csOpenViewer As String = "N"
    Private Const csCertificateHoldUpQuestion As String = "Y"
    Private Const csUseInventorViewForCertificates As String = "Y"
    Private Const csErrorLog As String = "Y"
    Private Const csContentCenterFilesChecked As String = "N"
    Private Const csMatchedDataShown As String = "Y"
    Private Const csCAD44FileChecked As String = "Y"
    Private Const csSaveNEWFiles As String = "Y"
    Private Const csShowErrorValuesToAll As String = "N"
    Private Const csShowVisualCheckCheckBoxToAll As String = "N"
    Private Const csWorkElementsDiffNumMatched As String = "Y"
    ''' <summary>
    ''' csLanguages holds one culture name, equal to csHomeLocale. asLanguages is the string-array
    ''' field of the same stem.
    ''' </summary>
    Private Const csLanguages As String = "de-DE"

    Public Const csShortCourseIDIsUserName As String = "N" 'part of Developer Entries

    'Errors
    Public Const csErrorNotFound As String = "Not found"
    Public Const csErrorCoding As String = "Coding"

    'ALTEREL-Communication
    'Protocols
    Public Const csProtocolDirectory As String = "Directory"
    ''' <summary>
    ''' The protocol names use mixed case, such as "Webdav" and "HTTPasync". csProtocolHTTP is a
    ''' prefix of both csProtocolHTTPasync and csProtocolHTTPRequest, so only an exact comparison
    ''' picks the plain HTTP protocol.
    ''' </summary>
    Public Const csProtocolFTP As String = "FTP"
    Public Const csProtocolHTTP As String = "HTTP"
    Public Const csProtocolHTTPasync As String = "HTTPasync"
    Public Const csProtocolWebDav As String = "Webdav"
    Public Const csProtocolHTTPRequest As String = "HTTPRequest"
    Public Const csProtocolSMTP As String = "SMTP"
    'CommTypes
    Public Const csCommAdminMode As String = "CommAdminMode"
    ''' <summary>
    ''' Each communication type's text is its constant name without the cs prefix, so a value seen
    ''' in an ini file or log maps straight back to the constant of that name.
    ''' </summary>
    Public Const csCommReportTransfer As String = "CommReportTransfer"
    Public Const csCommTutorRequest As String = "CommTutorRequest"
    Public Const csCommStartup As String = "CommStartup"
    Public Const csCommDownloadLink As String = "CommDownloadLink"
    Public Const csCommCAD44INIUpdate As String = "CommCAD44INIUpdate"
    Public Const csCommUploadINI As String = "CommUploadINI"
    Public Const csCommTutorConnect As String = "CommTutorConnect"

#End Region

#Region "Check-Flags Participants' check=must"

    ' Pr?fungen werden gezwungenermassen durchgef?hrt
    'Check-Flags
    Private Const csCheckAuthor As String = "Y"
    ''' <summary>
    ''' Every switch in this block is "Y" except csEnableFeedback. The matching Public Boolean
    ''' fields, such as bCheckAuthor, bCopyNorm and bBackupHome, have no initializer and read False,
    ''' so these texts take effect only once they are converted. csBackupHome and csBackupGroup are
    ''' Public, while their neighbours are Private.
    ''' </summary>
    Private Const csCheckAuthorGroup As String = "Y"
    Private Const csCheckMagicNumber As String = "Y"
    Private Const csCheckAdditional As String = "Y"
    Private Const csCheckAdditionalStrict As String = "Y"
    Private Const csCheckCopy As String = "Y"
    Private Const csCheckNoDerivedParts As String = "Y"
    Private Const csCopyNorm As String = "Y"
    Private Const csCopyAddIn As String = "Y"
    Private Const csCopyService As String = "Y"
    Private Const csEnableFeedback As String = "N"
    Private Const csEnableCourseDownloads As String = "Y"
    Private Const csEnableParticipantDownloads As String = "Y"
    Public Const csBackupHome As String = "Y"
    Public Const csBackupGroup As String = "Y"
    Private Const csTutorInitatedCertificate As String = "Y"
    Private Const csUseTranslation As String = "Y"
    'Check-Flags
    Private Const csCheckVendor As String = "Y"
    ''' <summary>
    ''' Every csCheck... text in this block is "Y" and every csForce... text is "N". From
    ''' csCheckEmptyTemplates on, most checks come with a Force partner, and each has a Boolean
    ''' field of the same stem, such as bCheckStyles and bForceStyles. bForceAuthorIDDefaultMissing
    ''' has no text constant of its own.
    ''' </summary>
    Private Const csCheckGeometricErrors As String = "Y"
    Private Const csCheckComponentCheck As String = "Y"
    Private Const csCheckComponent As String = "Y"
    Private Const csCheckConstraint As String = "Y"
    Private Const csCheckConstruction As String = "Y"
    Private Const csCheckPhysics As String = "Y"
    Private Const csCheckColour As String = "Y"
    Private Const csCheckGeometry As String = "Y"
    Private Const csCheckParameter As String = "Y"
    Private Const csCheckPrevious As String = "Y"
    Private Const csCheckCAD44Specific As String = "Y"
    Private Const csCheckOrigin As String = "Y"
    Private Const csCheckLastProject As String = "Y"
    Private Const csCheckEmptyTemplates As String = "Y"
    Private Const csForceEmptyTemplates As String = "N"
    Private Const csCheckOldversions As String = "Y"
    Private Const csForceOldversions As String = "N"
    Private Const csCheckInventorUser As String = "Y"
    Private Const csForceInventorUser As String = "N"
    Private Const csCheckTemplatesPath As String = "Y"
    Private Const csForceTemplatesPath As String = "N"
    Private Const csCheckTemplates As String = "Y"
    Private Const csForceTemplates As String = "N"
    Private Const csCheckAuthorIDDefault As String = "Y"
    Private Const csForceAuthorIDDefault As String = "N"
    Private Const csCheckProjectCount As String = "Y"
    Private Const csCheckProjectStrict As String = "Y"
    Private Const csCheckGroup As String = "Y"
    Private Const csCheckProject As String = "Y"
    Private Const csForceProject As String = "N"
    Private Const csCheckProjectPath As String = "Y"
    Private Const csForceProjectPath As String = "N"
    Private Const csCheckWorkGroupPaths As String = "Y"
    Private Const csForceWorkGroupPaths As String = "N"
    Private Const csCheckStyles As String = "Y"
    Private Const csForceStyles As String = "N"
    Private Const csCheckContentCenterPath As String = "Y"
    Private Const csForceContentCenterPath As String = "N"
    Private Const csCheckFileInProjectPath As String = "Y"
    Private Const csForceFileInProjectPath As String = "N"
    Private Const csCheckItemTests As String = "Y"
    Private Const csForceItemTests As String = "N"
    Private Const csCheckDerivedParts As String = "Y"
    Private Const csForceDerivedParts As String = "N"
    Private Const csCheckDeterminedSketches As String = "Y"
    Private Const csForceDeterminedSketches As String = "N"
    Private Const csCheckConsumedSketches As String = "Y"
    Private Const csForceConsumedSketches As String = "N"
    Private Const csCheckUnknownStatusSketches As String = "Y"
    Private Const csForceUnknownStatusSketches As String = "N"
    Private Const csCheckComponentReferences As String = "Y"
    Private Const csForceComponentReferences As String = "N"
    Private Const csCheckComponentChecked As String = "Y"
    Private Const csForceComponentChecked As String = "N"


#End Region

#Region "Developer Entries"

    ' Developer-Entries
    'Developer
    'Debug-Modus
    Public Const csCAD44DataCollector As String = "cad44datacollector.bat"
    ''' <summary>
    ''' "Hubwagen" also appears literally in csStartIniSection, the csDirBy... folder names,
    ''' csAdminCheckFile and csSourcePath. Changing csCourseType does not change any of those.
    ''' </summary>
    Private Const csCourseType As String = "Hubwagen"

#End Region


#End Region

#Region "ALTEREL-Eigenschaften"

    'Prozess 3.0
    Public Const csHiddenID As String = "Versteckte-ID"
    ''' <summary>
    ''' Each logical ID name has a ...Host partner that names a second property, and the host names
    ''' are standard Inventor iProperty names. csVisibleVendorIDHost equals csVendor below, so the
    ''' visible vendor ID and the file's vendor property share one property name.
    ''' </summary>
    Public Const csHiddenIDHost As String = "Catalog Web Link"
    Public Const csVisibleID As String = "Sichtbare-ID"
    Public Const csVisibleIDHost As String = "ALTEREL-ID" 'CN0001
    Public Const csHiddenVendorID As String = "Versteckte-Vendor-ID"
    Public Const csHiddenVendorIDHost As String = "Cost Center" 'HS-HH00NONO02
    Public Const csVisibleVendorID As String = "Sichtbare-Vendor-ID"
    Public Const csVisibleVendorIDHost As String = "Vendor" 'HH.00.NO.02
    Public Const csContentCenterID As String = "ContentCenter"
    Public Const csMaterial As String = "Material"
    Public Const csDensity As String = "Density"
    Public Const csMagicNumber As String = "1234"

    'Prozess 4.0
    Private Const csStartIniSection As String = "Hubwagen44"
    ''' <summary>
    ''' csAdminCheckFile is assembled at compile time to "%Drive%\Parameter+Hubwagen.ipt". It may
    ''' use csPartExtension before that is declared, because VB resolves constants independently of
    ''' their order. %Drive% is not a standard environment variable, so it stays in the text unless
    ''' it is replaced separately.
    ''' </summary>
    Private Const csAdminCheckFile As String = "%Drive%\Parameter+Hubwagen" & csPartExtension

    ''' <summary>
    ''' Path.GetExtension returns the dotted form, so its result compares equal to csPartExtension
    ''' and not to csInventorPartExtension, which is "ipt".
    ''' </summary>
    Public Const csPartExtension As String = ".ipt"

#End Region

#Region "Dateiendungen"

    ''' <summary>
    ''' The filters follow the description|pattern pairing of the .NET FileDialog.Filter property,
    ''' with ";" between several patterns of one entry. csOpenDialogFilter has three pairs, so
    ''' FilterIndex 1 selects all files, 2 parts and 3 assemblies. The Excel and executable filters
    ''' have two pairs each and the rest have one.
    ''' </summary>
    Public Const csOpenDialogFilter As String = "Alle Dateien (*.*)|*.*|Bauteile (*.ipt)|*.ipt|Baugruppe (*.iam)|*.iam"
    Public Const csOpenDialogFilterInventor As String = "Inventor-Dateien (*.ipt,*.iam,*.idw)|*.ipt;*.iam;*.idw"
    Public Const csOpenDialogFilterZip As String = "Zip-Dateien (*.zip)|*.zip"
    Public Const csOpenDialogFilterIni As String = "INI-Dateien (*.ini)|*.ini"
    Public Const csOpenDialogFilterExcel As String = "Excel 2010-Dateien (*.xlsx)|*.xlsx|Excel-Dateien (*.xls)|*.xls"
    Public Const csOpenDialogFilterExe As String = "Exe-Dateien (*.exe)|*.exe"
    Public Const csOpenDialogFilterExecutable As String = "Batch-Dateien (*.bat,*.cmd)|*.bat;*.cmd|Exe-Dateien (*.exe)|*.exe" ' Dateityp mit Ausführbarem Programm als Inhalt
    Public Const csOpenDialogFilterCAD44Profiles As String = "ALTEREL-Profil-Dateien (*.c44pf)|*.c44pf"

#End Region

#Region "Fehler"

    Public Const csDefaultCode As String = "default"

#End Region

#Region "Statistik-Eigenschaften"

    ''' <summary>
    ''' Levels are held as text: CInt turns csDefaultLevel "2" and csMaxScoringLevel "-1" into 2 and
    ''' -1 for iDefaultLevel and iMaxScoringLevel. Compare levels as numbers, because as text "10"
    ''' would sort before "2".
    ''' </summary>
    Public Const csDefaultLevel As String = "2"
    Public Const csMaxScoringLevel As String = "-1"

    ''' <summary>
    ''' csCAD44Code and csCAD44CodeLCase are one word in two cases; text that has been lower-cased
    ''' matches only the second. csCAD44PropertySet has the same value as csCAD44Code.
    ''' </summary>
    Public Const csCAD44Code As String = "ALTEREL"
    Public Const csCAD44CodeLCase As String = "alterel"

    'common properties in building file for extant/inc periods of time
    Public Const csGesamtzeit As String = "Gesamtzeit"
    Public Const csCenterOfMass As String = "Schwerpunkt"
    Public Const csRangeBoxMin As String = "BegrenzungspunktA"
    Public Const csRangeBoxMax As String = "BegrenzungspunktB"
    Public Const csMass As String = "Masse"
    Public Const csVolume As String = "Volumen"

    'variables used for statistics in participants file
    Public Const csLastProject As String = "Letztes Projekt"
    ''' <summary>
    ''' Several statistic names contain a space or a period, such as "Letztes Projekt", "Zugew.
    ''' Material" and "Konst.-Elemente-Checks". A list that joins them with csSpace or
    ''' csVersionSeparator cannot be split back on those characters.
    ''' </summary>
    Public Const csUserParameter As String = "Benutzerparameter"
    Public Const csParameterFiles As String = "Parameterdateien"
    Public Const csStartTime As String = "Startzeit"
    Public Const csStarterCount As String = "Startzahl"
    Public Const csAenderungen As String = "Aenderungen"
    Public Const csFileSaves As String = "Speicherungen"
    'variables used for statistics in Prozess 2 files
    Public Const csCAD44ID As String = "CAD44ID"
    ''' <summary>
    ''' csCAD44Material and csCAD44Density are German property keys, distinct from the English
    ''' csMaterial and csDensity above. A value has to be read back under the same key it was
    ''' written with.
    ''' </summary>
    Public Const csCAD44Material As String = "Zugew. Material"
    Public Const csCAD44MaterialInternalName As String = "Interner Materialname"
    Public Const csCAD44Density As String = "Dichte"
    Public Const csUserName As String = "Kennung"
    Public Const csFingerPrintFile As String = "Fingerabdruck Datei"
    Public Const csTemplateName As String = "Vorlagenname"
    Public Const csFileOrigin As String = "Ursprung"
    Public Const csCreator As String = "Lieferant"
    Public Const csVersion As String = "Version"
    Public Const csGeometryError As String = "Geometriefehler"
    Public Const csNoOfFeatures As String = "Arbeitsschritte"
    Public Const csWriter As String = "Generator"
    Public Const csNoOfComponents As String = "Komponenten"
    Public Const csWorkingElementsList As String = "Arbeitselemente"
    Public Const csNoOfComponentChecks As String = "Komponenten-Checks"
    Public Const csNoOfConstraintChecks As String = "Beziehungen-Checks"
    Public Const csNoOfConstElemChecks As String = "Konst.-Elemente-Checks"
    Public Const csLanguage As String = "Sprache"
    Public Const csColour As String = "Farbe"
    Public Const csDesignViews As String = "Ansichten"
    Public Const csDesignInfos As String = "Designinfos"
    Public Const csDesignParameter As String = "Designparameter"
    Public Const csTutorNotice As String = "Betreuernotiz"

    'ALTEREL-PropertySets
    Public Const csCAD44PropertySetVersionID As String = "1.08"
    Public Const csCAD44GeneralVersion As String = "0"

    '00 : gilt für alle Version (Differenzierung ?ber csCAD44FileSign)
    Public Const csBralaNoTool As String = "bralano"
    ''' <summary>
    ''' Each tool has a name, an ID and a main version, all as text. The IDs run "01" to "09" except
    ''' csCAD44toolID, which is "3" without a leading zero, so an ID made by zero-padding a number
    ''' to two digits matches every tool but that one. csBralaNoTool and csCAD44utilityTool share
    ''' the name "bralano", so only their IDs "01" and "05" separate them.
    ''' </summary>
    Public Const csBralaNoID As String = "01"
    Public Const csBralaNoMainVersion As String = "1"

    Public Const csCAD44checkTool As String = "check44"
    Public Const csCAD44checkID As String = "02"
    Public Const csCAD44checkMainVersion As String = "9"

    Public Const csCAD44toolTool As String = "cad44tool"
    Public Const csCAD44toolID As String = "3"
    Public Const csCAD44toolMainVersion As String = "1"

    Public Const csCAD44testatTool As String = "cad44testat"
    Public Const csCAD44testatID As String = "04"
    Public Const csCAD44testatMainVersion As String = "1"

    Public Const csCAD44utilityTool As String = "bralano"
    Public Const csCAD44utilityID As String = "05"
    Public Const csCAD44utilityMainVersion As String = "1"

    Public Const csCAD44classroomTool As String = "cad44classroom"
    Public Const csCAD44classroomID As String = "06"
    Public Const csCAD44classroomMainVersion As String = "1"

    ''' <summary>
    ''' The installer is the only tool with a minor version; joined with csVersionSeparator, the two
    ''' read "9.992".
    ''' </summary>
    Public Const csCAD44installerTool As String = "cad44installer"
    Public Const csCAD44installerID As String = "07"
    Public Const csCAD44installerMainVersion As String = "9"
    Public Const csCAD44installerMinorVersion As String = "992"

    Public Const csCAD44appTool As String = "cad44app"
    Public Const csCAD44appID As String = "08"
    Public Const csCAD44appMainVersion As String = "1"

    Public Const csCAD44datacollectTool As String = "cad44datacollector"
    Public Const csCAD44datacollectID As String = "09"
    Public Const csCAD44datacollectMainVersion As String = "1"

#End Region

    'weitere Parameter
    Public Const csStandardBrowser As String = "Standard"
    Public Const csInstallCourse As String = "INSTALL"

    Private Const csDummy As String = "1_dummy"

    Public Const csTipDrawing As String = "z1.idw"

    ''' <summary>
    ''' csAppOptionsFile carries a %CourseType% token of the csReplaceChar form. With csCourseType
    ''' substituted it reads "anwendungsoptionen44-Hubwagen.xml". sAppOptionsFile and sCourseType
    ''' are the fields of the same stem.
    ''' </summary>
    Public Const csAppOptionsFile As String = "anwendungsoptionen44-%CourseType%.xml"

    ''' <summary>
    ''' csDefaultPartner5, csLowestLevel and csWrongPasswordCount are numbers held as text. The
    ''' integer fields iDefaultPartner5 and iWrongPasswordCount have the same stem and start at 0.
    ''' </summary>
    Public Const csDefaultPartner5 As String = "2"
    Public Const csLowestLevel As String = "1"
    Public Const csWrongPasswordCount As String = "5"
    Private Const csCourseEnvironment As String = "PPS"
    Private Const csHiddenIDSpaces As String = "!64x"
    ''' <summary>
    ''' csInventorRelease is built into csInventorUserAddinsDirectory at compile time, so changing
    ''' it changes that path too. It does not reach csInventorBinPath or csInventorViewBinPath,
    ''' which carry a %Release% token instead.
    ''' </summary>
    Public Const csInventorRelease As String = "2024"

    ''' <summary>
    ''' csChooseInventorRelease is a word, not a release number, so code that converts a release
    ''' text to a number has to exclude it first.
    ''' </summary>
    Public Const csChooseInventorRelease As String = "Wählbar"

    Private Const csActualCertificate As String = ""

    ' common parameters for user varable section constants ( read: trunk of person variables)
    Public Const csCAD44PropertySet As String = "ALTEREL"
    ''' <summary>
    ''' The Summary, Document Summary, User Defined and Design Tracking names are the display names
    ''' of Inventor's built-in property sets. csCAD44PropertySet names a set of its own and equals
    ''' csCAD44Code.
    ''' </summary>
    Public Const csSummaryPropertySet As String = "Inventor Summary Information"
    Public Const csDocumentSummaryPropertySet As String = "Inventor Document Summary Information"
    Public Const csUserPropertySet As String = "Inventor User Defined Properties"
    Public Const csDesignTrackingPropertySet As String = "Design Tracking Properties"
    Public Const csContentLibraryComponentPropertySet As String = "Content Library Component Properties"
    Public Const csContentPropertySet As String = "ContentCenter"


    ' property names of inventor files
    Public Const csDisplayName As String = "DisplayName"
    Public Const csInternalName As String = "InternalName"
    Public Const csRevisionID As String = "RevisionID"
    Public Const csFullFileName As String = "FullFileName"
    Public Const csModifiable As String = "Modifiable"
    Public Const csVendor As String = "Vendor"
    Public Const csLastUpdatedWith As String = "Last Updated With"

    'Ribbons
    Public Const csUIRibbonInternalNameCheckAll As String = "UIRibbonCAD44CA"
    ''' <summary>
    ''' Every internal ribbon name starts with "UIRibbonCAD44". Suffixes such as "CC", "CCO" and
    ''' "CConstElem" share leading letters, so a control is identified only by its exact full name.
    ''' </summary>
    Public Const csUIRibbonInternalNameCheckConstraints As String = "UIRibbonCAD44CC"
    Public Const csUIRibbonInternalNameListConstraints As String = "UIRibbonCAD44LC"
    Public Const csUIRibbonInternalNameRequiredConstraints As String = "UIRibbonCAD44RC"
    Public Const csUIRibbonInternalNameWriteConstraints As String = "UIRibbonCAD44WC"
    Public Const csUIRibbonInternalNameCheckConstElems As String = "UIRibbonCAD44CConstElem"
    Public Const csUIRibbonInternalNameWriteConstElems As String = "UIRibbonCAD44WConstElem"
    Public Const csUIRibbonInternalNameCheckFolders As String = "UIRibbonCAD44CF"
    Public Const csUIRibbonInternalNameCheckComponents As String = "UIRibbonCAD44CCO"
    Public Const csUIRibbonInternalNameWriteComponents As String = "UIRibbonCAD44WCO"
    Public Const csUIRibbonInternalNameBoundingBox As String = "UIRibbonCAD44BB"
    Public Const csUIRibbonInternalNameConvertFiles As String = "UIRibbonCAD44CONV"
    Public Const csUIRibbonInternalNameHelp As String = "UIRibbonCAD44HELP"

    'Ribbon-Tabs
    Public Const csRibbonAssembly As String = "Assembly"
    ''' <summary>
    ''' csRibbonAssembly, csRibbonPart and csRibbonZeroDoc are the names of Inventor's assembly,
    ''' part and no-document ribbons, and the csId... texts are internal tab names. All of them have
    ''' to match Inventor's spelling exactly.
    ''' </summary>
    Public Const csRibbonPart As String = "Part"
    Public Const csRibbonZeroDoc As String = "ZeroDoc"

    Public Const csIdTabInspect As String = "id_TabInspect"
    Public Const csIdGetStarted As String = "id_GetStarted"
    Public Const csIdTabTools As String = "id_TabTools"

    Public Const csCAD44Panel As String = "CAD44Panel"

    'types of constraint
    Public Const csConstraintFlush As String = "Flush"
    ''' <summary>
    ''' None of the constraint type words is a prefix of another, so StartsWith and equality give
    ''' the same result for them. csConstraintUCS is the same text as csCAD44UCS.
    ''' </summary>
    Public Const csConstraintMate As String = "Mate"
    Public Const csConstraintAngle As String = "Angle"
    Public Const csConstraintTangent As String = "Tangent"
    Public Const csConstraintInsert As String = "Insert"
    Public Const csConstraintSymmetry As String = "Symmetry"
    Public Const csConstraintUCS As String = "UCS"

    'solution types of constraints
    Public Const csSolutionTypeAligned As String = "Aligned"
    ''' <summary>
    ''' Three distinct texts stand for a missing or irrelevant solution type. A test against only
    ''' one of them leaves the other two counted as real solution types.
    ''' </summary>
    Public Const csSolutionTypeUndirected As String = "Undirected"
    Public Const csSolutionTypeOpposed As String = "Opposed"
    Public Const csSolutionTypeNo As String = "NoSolutionType"
    Public Const csSolutionTypeUnavailable As String = "Unavailable"
    Public Const csSolutionTypeDoesNotMatter As String = "DoesNotMatter"

    ' common parameters for Faults
    Public Const csFaultNoTest As String = "999"
    ''' <summary>
    ''' Fault codes are three-digit text, so string order equals numeric order; "000" and
    ''' "998"/"999" sit at the ends, and csFault is csEmpty. Many names share one code, so a code
    ''' found in a result cannot be turned back into a single name. For example, "002" stands for
    ''' wrong creator, group, owner and not-group-member, and "024" for derivate, copy and
    ''' counterpart.
    ''' </summary>
    Public Const csFaultAllPermitted As String = "998"
    Public Const csFault As String = csEmpty
    Public Const csFaultSketchUnknownStatus As String = "031"
    Public Const csFaultColour As String = "030"
    Public Const csFaultStyles As String = "029"

    Public Const csFaultWrongCreator As String = "002"
    Public Const csFaultWrongGroup As String = csFaultWrongCreator
    Public Const csFaultNotGroupMember As String = csFaultWrongCreator
    Public Const csFaultWrongFileName As String = "028"
    Public Const csFaultWorkGroupPaths As String = "027"
    Public Const csFaultContentCenterPath As String = "026"
    Public Const csFaultDerivedParts As String = "025"
    Public Const csFaultDerivate As String = "024"
    Public Const csFaultCopy As String = csFaultDerivate
    Public Const csFaultCounterPart As String = csFaultDerivate
    Public Const csFaultWrongOrigin As String = "023"
    Public Const csFaultWrongProject As String = "022"
    Public Const csFaultNotCAD44Project As String = csFaultWrongProject
    Public Const csFaultWrongParameterFile As String = "021"
    Public Const csFaultTooLessParameterFiles As String = csFaultWrongParameterFile
    Public Const csFaultWrongParameter As String = "020"
    Public Const csFaultTooLessParameter As String = csFaultWrongParameter
    Public Const csFaultCenterOfMass As String = "019"
    Public Const csFaultVolume As String = "018"
    Public Const csFaultMass As String = "017"
    Public Const csFaultDensity As String = "004"
    Public Const csFaultItemChecks As String = "016"
    ''' <summary>
    ''' The numbered faults collapse onto fewer codes: Constraint1 to Constraint3 all give "014",
    ''' ConstElem1 and ConstElem2 give "015", and Component1 and Component2 give "011". Component3
    ''' and Component4 keep "012" and "013".
    ''' </summary>
    Public Const csFaultConstElem2 As String = "015"
    Public Const csFaultConstElem1 As String = csFaultConstElem2
    Public Const csFaultConstraint3 As String = "014"
    Public Const csFaultConstraint2 As String = csFaultConstraint3
    Public Const csFaultConstraint1 As String = csFaultConstraint3
    Public Const csFaultComponent4 As String = "013"
    Public Const csFaultComponent3 As String = "012"
    Public Const csFaultComponent2 As String = "011"
    Public Const csFaultComponent1 As String = csFaultComponent2
    ''' <summary>
    ''' Unconsumed and underconstrained sketches share one code per level, "010" for component
    ''' sketches and "009" for sketches, while csFaultSketchUnknownStatus has its own "031".
    ''' </summary>
    Public Const csFaultCompSketchUnconsumed As String = "010"
    Public Const csFaultCompSketchUnderConstrained As String = csFaultCompSketchUnconsumed
    Public Const csFaultSketchUnconsumed As String = "009"
    Public Const csFaultSketchUnderConstrained As String = csFaultSketchUnconsumed
    Public Const csFaultUserName As String = "008"
    Public Const csFaultOldVersions As String = "007"
    Public Const csFaultTemplatePath As String = "006"
    Public Const csFaultFeatures As String = "005"
    Public Const csFaultMaterial As String = "004" '02.03: dieselbe Nummer wie bei Dichte, da pr?fer InnerError entfallen ist
    Public Const csFaultBoundingBox As String = "003"
    Public Const csFaultWrongOwner As String = csFaultWrongCreator
    Public Const csFaultWrongTemplate As String = "001"

    Public Const csFaultNonePermitted As String = "000"

    'Dateiendungen zum Pr?fen von Pfadproblemen
    Public Const csInventorPartExtension As String = "ipt"
    ''' <summary>
    ''' These extensions have no leading dot, so a result of Path.GetExtension has to lose its dot
    ''' before it compares equal. csExcel2007Extension "xls" is a prefix of csExcelExtension "xlsx",
    ''' so only an exact comparison separates them.
    ''' </summary>
    Public Const csInventorAssemblyExtension As String = "iam"
    Public Const csInventorDrawingExtension As String = "idw"
    Public Const csInventorProjectExtension As String = "ipj"
    Public Const csExcelExtension As String = "xlsx"
    Public Const csExcel2007Extension As String = "xls"

    Public Const csOlderVersions As String = "oldversions"
    Public Const csLockFile As String = "lockfile.lck"

    ''' <summary>
    ''' The default modes are the text "0". CInt turns each into 0, which is ciAdminModeStick,
    ''' ciTutorRequestModeNoRequests, ciReportTransferModeNoTransfer,
    ''' ciStartupCommunicationModeNoTransfer and ciTutorConnectModeAutoSync in the lists below. The
    ''' integer mode fields also start at 0.
    ''' </summary>
    Public Const csAdminMode As String = "0"
    Public Const csTutorRequestMode As String = "0"
    Public Const csTutorConnectMode As String = "0"
    Public Const csReportTransferMode As String = "0"
    Public Const csStartupCommunicationMode As String = "0"

    ' source directory for copy172 of files
    Public Const csSourcePath As String = "T:\alterel\Hubwagen44\"

    ''' <summary>
    ''' The add-in folder is fixed at compile time to the release in csInventorRelease, ending in
    ''' "\Inventor 2024\Addins". The %AppData% token still needs environment expansion.
    ''' csInventorAddinsSubDirectory gives the same "\Addins" tail for building the path under
    ''' another root.
    ''' </summary>
    Public Const csInventorUserAddinsDirectory As String = "%AppData%\Autodesk\Inventor " & csInventorRelease & "\Addins"
    Public Const csInventorAddinsSubDirectory As String = csFolderSeparator & "Addins"

    ''' <summary>
    ''' csInventor and csInventorView are executable file names, while csInventorProcess and
    ''' csInventorViewProcess are the same names without ".exe". That second form is the one
    ''' Process.GetProcessesByName expects.
    ''' </summary>
    Public Const csInventor As String = "inventor.exe"
    Private Const csInventorProcess As String = "inventor"
    Private Const csInventorView As String = "inventorview.exe"
    Private Const csInventorViewProcess As String = "inventorview"
    ''' <summary>
    ''' Both bin paths hold two tokens. %ProgramFiles% is a standard environment variable, but
    ''' %Release% is not, so environment expansion alone leaves it in place. Replacing it with
    ''' "2024" gives a path ending in "\Inventor 2024\Bin\", to which csInventor or csInventorView
    ''' append directly.
    ''' </summary>
    Public Const csInventorBinPath As String = "%ProgramFiles%\Autodesk\Inventor %Release%\Bin\"
    Public Const csInventorViewBinPath As String = "%ProgramFiles%\Autodesk\Inventor View %Release%\Bin\"
    Public Const csInventorViewMissingVersion As String = "2023"
    Public Const csInventorViewIncludedVersion As String = "2020"

#Region "Tutor Services"

    ''' <summary>
    ''' The two e-mail subjects are German text. The request kinds between them are English
    ''' identifiers without spaces and are not subject lines.
    ''' </summary>
    Public Const csTutoringEmailSubjectCertificate As String = "Testatwunsch"
    Public Const csCertificateWish As String = "CertificateWish"
    Public Const csProcessingRequest As String = "ProcessingRequest"
    Public Const csWorkFlowQuestion As String = "WorkFlowQuestion"
    Public Const csOrgQuestion As String = "OrgQuestion"
    Public Const csBRAVIRIASupport As String = "BRAVIRIASupport"
    Public Const csCertificateEmailSubjectCertificate As String = "Testatübermittlung"
    Public Const csDataTransfer As String = "DataTransfer"

#End Region

    'environment const variables
    Private Const csEnvUser As String = "USERNAME"
    ''' <summary>
    ''' USERNAME is a standard Windows environment variable; VORNAME is not and may be absent. In
    ''' that case Environment.GetEnvironmentVariable returns Nothing.
    ''' </summary>
    Private Const csEnvFirstName As String = "VORNAME"

    'registry entries
    Private Const csBralaNoSwitch As String = "BralaNoSwitch"
    Private Const csCAD44GIni As String = "CAD44GIni"
    Private Const csCAD44UIni As String = "CAD44UIni"
    Private Const csCAD44TIni As String = "CAD44TIni"

    ''' <summary>
    ''' csCAD44RegKey is a full key path starting with the HKEY_CURRENT_USER root name, the form
    ''' that Microsoft.Win32.Registry.GetValue and SetValue take, so its values are per user. The
    ''' value names that follow are plain names without a path. sCAD44RegKey is the field of the
    ''' same stem.
    ''' </summary>
    Private Const csCAD44RegKey As String = "HKEY_CURRENT_USER\Software\BRAVIRIA-Soft\ALTEREL"

    Public Const csCAD44RegRunAddin As String = "RunAddin"

    Private Const csCAD44RegGeneralIniFile As String = "GeneralIniFile"

    Private Const csCAD44RegUserIniFile As String = "UserIniFile"

    Private Const csCAD44RegUserAddinOrigin As String = "AddinOrigin"

    ' Registry entries for virtual network drives
    Private Const csUserNetworkRegKey As String = "HKEY_CURRENT_USER\Network"
    ''' <summary>
    ''' Windows keeps persistent drive mappings under this per-user key, one subkey per drive
    ''' letter, each with a RemotePath value holding the share. It is a second source, next to
    ''' WNetGetConnection, for where a letter such as "T:" points.
    ''' </summary>
    Private Const csUserNetworkRemotePath As String = "RemotePath"

    'time values
    Private Const ciWaitForView As Integer = 3000 '= 3 sec (?ndern f?r geringere ?berpr?fungsh?ufigkeit)
    ''' <summary>
    ''' Both wait values are in milliseconds. The fields iWaitForView and iWaitForExplorers have the
    ''' same stem and start at 0.
    ''' </summary>
    Private Const ciWaitForExplorers As Integer = 3000 '= 3 sec (?ndern f?r geringere ?berpr?fungsh?ufigkeit)

    ''' <summary>
    ''' The Public counterparts iDebugLevel, iMatchingThreshold and iLevenshteinThreshold start at
    ''' 0, not at these values.
    ''' </summary>
    Private Const ciDebuglevel As Integer = 2
    Private Const ciMatchingThreshold As Integer = 4
    Private Const ciLevenshteinThreshold As Integer = 10

    Public Const ciAdminModeDefaultDuration As Integer = 5 'in days
    ''' <summary>
    ''' ciUpdateInterval evaluates to 120 seconds at compile time; a timer interval in milliseconds
    ''' would be 120 * 1000 = 120000.
    ''' </summary>
    Public Const ciUpdateInterval As Integer = 2 * 60 'in seconds

    Public Const ciIDClassGroupPartnerSchemeNumber As Integer = 0

    ' Name der Nachricht
    Public Const ciStandardMailer As Integer = 0
    ''' <summary>
    ''' The mail channels are numbered 0 to 3, while the tutor-request and report-transfer modes
    ''' below number the same mailers differently. A mailer number is therefore not interchangeable
    ''' with a mode number: ciCAD44Mailer is 1 here, but 3 as a tutor-request mode and 4 as a
    ''' report-transfer mode.
    ''' </summary>
    Public Const ciCAD44Mailer As Integer = 1
    Public Const ciFileMail As Integer = 2
    Public Const ciNoMail As Integer = 3

    'BralaNo-Switch
    Public Const ciAddinSwitchInactivateWithoutNotice As Integer = 1
    ''' <summary>
    ''' The add-in switch values run 1 to 7 with no 0. iRegValueAddinBehaviour starts at 0 and so
    ''' matches none of them until it is set.
    ''' </summary>
    Public Const ciAddinSwitchInactivateWithNotice As Integer = 2
    Public Const ciAddinSwitchContinueWithNotice As Integer = 3
    Public Const ciAddinSwitchContinueWithoutNotice As Integer = 4
    Public Const ciAddinSwitchAskToStopInventor As Integer = 5
    Public Const ciAddinSwitchStopInventorAnyWay As Integer = 6
    Public Const ciAddinSwitchAskToStop As Integer = 7

    ' Kommunikationswege (Reichweite = Summe Stellenwerte)
    Public Const ciCommAdminModeMinTransferData As Integer = 4 '1 Bit f?r Existenz, 3 Bits f?r Biten der Reichweite
    ''' <summary>
    ''' The values are sums of place values. 4 is binary 100, with only the third bit set, and 1 is
    ''' binary 001, with only the lowest bit. A test for one place value is a bitwise And; for
    ''' example, 5 And 4 = 4.
    ''' </summary>
    Public Const ciCommTutorRequestMinTransferData As Integer = 4
    Public Const ciCommReportTransferMinTransferData As Integer = 4
    Public Const ciCommStartupMinTransferData As Integer = 1
    Public Const ciCommTutorConnectMinTransferData As Integer = 1

    ' Admin-Modes
    ' Stick
    Public Const ciAdminModeStick As Integer = 0
    ''' <summary>
    ''' Admin modes run 0 to 5: the two stick forms are 0 and 1, followed by the developer forms
    ''' input, file, download and hybrid as 2 to 5. iAdminMode starts at 0, which is
    ''' ciAdminModeStick.
    ''' </summary>
    Public Const ciAdminModeCodedStick As Integer = 1
    ' Developer
    Public Const ciAdminModeInput As Integer = 2
    Public Const ciAdminModeFile As Integer = 3
    Public Const ciAdminModeDownload As Integer = 4
    Public Const ciAdminModeHybrid As Integer = 5

    'Tutor-Request-Modes
    Public Const ciTutorRequestModeNoRequests As Integer = 0
    ''' <summary>
    ''' Tutor-request modes run 0 to 4 and report-transfer modes 0 to 5. In both lists 0 is the
    ''' no-traffic entry and 1 AutoSync, and after that the numbers diverge.
    ''' </summary>
    Public Const ciTutorRequestModeAutoSync As Integer = 1
    Public Const ciTutorRequestModeStandardMailer As Integer = 2 'obsolete
    Public Const ciTutorRequestModeCAD44Mailer As Integer = 3
    Public Const ciTutorRequestModeFileMail As Integer = 4

    'Report-Transfer-Modes
    Public Const ciReportTransferModeNoTransfer As Integer = 0
    Public Const ciReportTransferModeAutoSync As Integer = 1
    Public Const ciReportTransferModeGroupINI As Integer = 2
    Public Const ciReportTransferModeStandardMailer As Integer = 3
    Public Const ciReportTransferModeCAD44Mailer As Integer = 4
    Public Const ciReportTransferModeUpload As Integer = 5

    'Startup-Communication-Modes
    Public Const ciStartupCommunicationModeNoTransfer As Integer = 0
    ''' <summary>
    ''' Startup communication modes run 0 to 3. Tutor-connect modes have only 0 (AutoSync) and 1
    ''' (Upload), so, unlike the other lists, 0 there is not a no-transfer value.
    ''' </summary>
    Public Const ciStartupCommunicationModeCAD44Mailer As Integer = 1
    Public Const ciStartupCommunicationModeUpload As Integer = 2
    ' Obsolete 2008
    Public Const ciStartupCommunicationModeRequest As Integer = 3

    'Tutor-Connect-Modes
    Public Const ciTutorConnectModeAutoSync As Integer = 0
    Public Const ciTutorConnectModeUpload As Integer = 1

    ' mathematical constants
    Public Const ciModulo As Integer = 5
    Public Const ciTrunc As Integer = 8

    'for outlook color categories
    Public Const ciColorParticipant As Integer = 0
    ''' <summary>
    ''' The colour-category numbers run 0 to 3, and ciCommOnlyTutor shares the value 2 with
    ''' ciColorTutor.
    ''' </summary>
    Public Const ciColorIntermediate As Integer = 1
    Public Const ciColorTutor As Integer = 2
    Public Const ciColorRepair As Integer = 3
    Public Const ciCommOnlyTutor As Integer = 2

    ' maximal values of scoring system
    Public Const ciMaxScoreValue As Integer = 4

    ' maximal significant variation for comparisation of float numbers
    Private Const csSignificantVariation As String = "0,0001"

    ''' <summary>
    ''' Dim at class level makes oApprDoc and sApprDocFile Private. An ApprenticeServerDocument is
    ''' opened through Inventor's Apprentice server, which reads files without the full application.
    ''' myInventorInterfaceApp, below, is typed Object, so calls through it are late bound and
    ''' resolved at run time.
    ''' </summary>
    Dim oApprDoc As ApprenticeServerDocument
    Dim sApprDocFile As String
    ' access to inventor interface
    Dim myInventorInterfaceApp As Object


    ' ************************************************************************************************
    ' general variables of ALTEREL-class
    ' ************************************************************************************************

    ' name of participant and his group
    Public sFirstName As String
    ''' <summary>
    ''' The name and path fields have no initializers, so each starts as Nothing. In VB, s = "" is
    ''' True for Nothing, but calling Length or Trim on it throws; String.IsNullOrEmpty covers both
    ''' states.
    ''' </summary>
    Public sUserName As String
    Public sClass As String
    Public sGroup As String
    Public sPartner As String
    Public sConsecutiveNumber As String
    ''' <summary>
    ''' Each sReplaceString... field has a plain partner of the same name part: sFirstName,
    ''' sUserName, sClass, sGroup and sPartner.
    ''' </summary>
    Public sReplaceStringFirstName As String
    Public sReplaceStringUserName As String
    Public sReplaceStringClass As String
    Public sReplaceStringGroup As String
    Public sReplaceStringPartner As String
    Public sKurs As String
    Public sCourseType As String
    Public sDefaultCode As String
    Public sDirByVideo As String
    Public sDirByStructuring As String
    Public sDirByOther As String
    Public sDirTemplates As String
    Public sDirService As String
    Public sDirTransfer As String
    Public sCAD44StyleLibrary As String
    Public sPostFixUser As String
    Public sPostFixGroup As String
    Public sInventor As String
    Public sInventorView As String
    Public sOpen2ExplorersTool As String
    Public sCourseEnvironment As String
    Public sDownloadLink As String
    Public sTipDrawing As String
    Public sInventorRelease As String
    Public sInstallationExtension As String
    Public sCAD44Program As String
    Public sCAD44PropertySet As String
    ''' <summary>
    ''' sIniEnvironment has no As clause, so it is declared as Object and can hold a value of any
    ''' type.
    ''' </summary>
    Public sIniEnvironment
    Public sCompleteHomePath As String
    Public sCompleteHomePathByVideo As String
    Public sCompleteHomePathByStructuring As String
    Public sCompleteHomePathByOther As String
    Public sCompleteHomePathTemplates As String
    Public sCompleteHomePathService As String

    Public sGroupPathRoot As String
    Public sCompleteGroupPath As String
    Public sCompleteGroupPathService As String
    Public sCompleteGroupPathTransfer As String
    Public sConsecutiveNumberFile As String
    Public sCAD44RegKey As String
    Public sHTHCAD44AppDataPath As String
    Public sTempPath As String
    Public sHiddenIDSpaces As String
    Public sLastCheckedFileStandard As String
    Public sLastCheckedDirectoryStandard As String
    Public sLastCheckedFile As String
    Public sLastCheckedDirectory As String
    Public sCounterCheckDirectory As String
    Public sInventorBinPath As String
    Public sInventorViewBinPath As String
    Public sSourcePath As String
    Public sCAD44HomePath As String
    Public sTutoringDataPath As String
    Public sAdminDataPath As String
    Public sFileMailMailPath As String
    Public sCAD44AdminProject As String
    Public sContentCenterPath As String
    Public sContentCenterDir As String
    Public sInventorUserAddinsDirectory As String
    Public sCAD44DataCollector As String
    Public sCAD44ErrorLogfile As String
    Public sReportingFile As String
    ''' <summary>
    ''' sViewedFileTypes is the only string field here with an initializer. It starts as "" rather
    ''' than Nothing, so string methods can be called on it at once.
    ''' </summary>
    Public sViewedFileTypes As String = ""
    Public sTutoringEMailAdr As String
    Public sProjectsWithOtherPartnersList As String
    Public sUserProjectsWithOtherPartnersList As String
    Public sOtherPartnersList As String
    Public sOtherPartnersPathList As String
    Public sLastCertificate As String
    Public sRequestCertificate As String
    Public sGeneralIniFile As String
    Public sGeneralInstIniFileName As String
    Public sCAD44TestFile As String
    Public sUploadingFile As String
    Public sUserIniFile As String
    Public sUserIniFileName As String
    Public sGroupIniFile As String
    Public sGroupIniFileName As String
    Public sPartnerIniFile As String
    Public sPartnerIniFileName As String
    Public sResultsIniFile As String
    Public sParticipantIniFile As String
    Public sAdminProjectPath As String
    Public sActualCertificate As String
    Public sDesignParameter As String
    Public sDesignParameterStartupValue As String
    Public sDesignParameterTestValue As String
    Public sDebugPlace As String
    Public sDebugProcedure As String
    Public sCollectedNamesDuringCheck As String
    Public sMinimalNetVersion As String
    Public sSystemDecimalSeperator As String
    Public sNetRemotename As String
    Public sAppOptionsFile As String
    ''' <summary>
    ''' The array fields stay Nothing until dimensioned, so UBound, Length or For Each on them
    ''' before that throws. The (,) fields are two-dimensional; their bounds are read with
    ''' UBound(array, 1) and UBound(array, 2).
    ''' </summary>
    Public asPartnerIds() As String
    Public asRoomList() As String
    Public asCertificates() As String
    Public asCAD44Files() As String
    Public asCAD44FileNames() As String
    Public asLanguages() As String
    Public asProjectNames() As String
    Public asPossibleCertificates() As String
    Public asLevels() As String
    Public asInventorReleaseSpecials() As String
    Public asFileTypes(,) As String
    Public asCourseTypes(,) As String
    Public asColours(,) As String
    Public asMaterials(,) As String
    Public asCourseEnvironments(,) As String
    Public asCertificateTypes(,) As String
    Public asTemplates() As String
    Public asIgnoredTerms() As String
    Public asUnregularNotation() As String
    Public asUnregularNotationSimplified() As String
    Public asIUnits() As String
    Public asProjectEndings() As String
    Public asProjectsWithOtherPartner() As String
    Public asDesignParameterOtherValues() As String
    Public asNoCertificates() As String
    ''' <summary>
    ''' abCertificateLevels is the only Boolean array among these fields.
    ''' </summary>
    Public abCertificateLevels(,) As Boolean
    Public asProjects(,) As String
    Public asProjectPartners(,) As String
    Public asRooms(,) As String
    Public asTutors(,) As String
    Public asExceptions(,) As String
    Public asPreviousVersions(,) As String
    Public asDirectoryTransfers(,) As String
    Public asFileList() As String
    Public asNetworkMapping(,) As String
    Public asInventorReleases() As String
    Public asInventorMinimalInternalReleases() As String
    Public asCAD44PropertySetItems() As String
    Public asCAD44PropertySetItemsRelevant() As String
    Public asCapitalizeAfterChars() As String
    Public asSpecialCharacters() As String
    Public asViewerEntries() As String
    Public asExceptionTypeConstants() As String
    Public asCertificateTypeConstants() As String
    Public asFileTypeConstants() As String
    Public asFaultTypeConstants() As String
    Public asSolutionTypes() As String
    Public asConnectionTypes() As String

    'for project check
    Public bCheckAuthor As Boolean
    ''' <summary>
    ''' Each bCheck... and bForce... field has a csCheck... or csForce... text of the same stem
    ''' above, but all of them start as False, whatever that text says.
    ''' </summary>
    Public bCheckAuthorGroup As Boolean
    Public bCheckAdditional As Boolean
    Public bCheckAdditionalStrict As Boolean
    Public bCheckMagicNumber As Boolean
    Public bCheckCopy As Boolean
    Public bCheckNoDerivedParts As Boolean
    Public bCheckVendor As Boolean
    Public bCheckGeometricErrors As Boolean
    Public bCheckComponentCheck As Boolean
    Public bCheckComponent As Boolean
    Public bCheckConstraint As Boolean
    Public bCheckConstruction As Boolean
    Public bCheckPhysics As Boolean
    Public bCheckColour As Boolean
    Public bCheckGeometry As Boolean
    Public bCheckParameter As Boolean
    Public bCheckPrevious As Boolean
    Public bCheckCAD44Specific As Boolean
    Public bCheckOrigin As Boolean
    Public bCheckLastProject As Boolean
    Public bCheckTemplatesPath As Boolean
    Public bForceTemplatesPath As Boolean
    Public bCheckEmptyTemplates As Boolean
    Public bForceEmptyTemplates As Boolean
    Public bCheckOldversions As Boolean
    Public bForceOldversions As Boolean
    Public bCheckInventorUser As Boolean
    Public bForceInventorUser As Boolean
    Public bCheckTemplates As Boolean
    Public bForceTemplates As Boolean
    Public bCheckAuthorIDDefault As Boolean
    Public bForceAuthorIDDefault As Boolean
    Public bForceAuthorIDDefaultMissing As Boolean
    Public bCheckProjectCount As Boolean
    Public bCheckProjectStrict As Boolean
    Public bCheckGroup As Boolean
    Public bCheckProject As Boolean
    Public bForceProject As Boolean
    Public bCheckProjectPath As Boolean
    Public bForceProjectPath As Boolean
    Public bCheckWorkGroupPaths As Boolean
    Public bForceWorkGroupPaths As Boolean
    Public bCheckStyles As Boolean
    Public bForceStyles As Boolean
    Public bCheckContentCenterPath As Boolean
    Public bForceContentCenterPath As Boolean
    Public bCheckFileInProjectPath As Boolean
    Public bForceFileInProjectPath As Boolean
    Public bCheckItemTests As Boolean
    Public bForceItemTests As Boolean
    Public bCheckDerivedParts As Boolean
    Public bForceDerivedParts As Boolean
    Public bCheckDeterminedSketches As Boolean
    Public bForceDeterminedSketches As Boolean
    Public bCheckConsumedSketches As Boolean
    Public bForceConsumedSketches As Boolean
    Public bCheckUnknownStatusSketches As Boolean
    Public bForceUnknownStatusSketches As Boolean
    Public bCheckComponentReferences As Boolean
    Public bForceComponentReferences As Boolean
    Public bCheckComponentChecked As Boolean
    Public bForceComponentChecked As Boolean

    'further global variables
    Public bSystemRecordingData As Boolean
    ''' <summary>
    ''' The system and user variants of recording and sharing sit beside the plain bRecordingData
    ''' and bSharingData; all six start as False.
    ''' </summary>
    Public bSystemSharingData As Boolean
    Public bUserRecordingData As Boolean
    Public bUserSharingData As Boolean
    Public bParticipantInitialized As Boolean
    Public bShowAllCertificates As Boolean
    Public bAdminModeLoad As Boolean
    Public bRecordingData As Boolean
    Public bSharingData As Boolean
    Public bUseMasterIni As Boolean
    Public bOtherPartnerPossible As Boolean
    Public bUseOtherPartner As Boolean
    Public bUseUserINIFIle As Boolean
    Public bInstallationCommandLine As Boolean
    Public bCertificatesTested As Boolean
    Public bInitOK As Boolean
    Public bIDClassGroupPartnerScheme As Boolean
    Public bUseClass As Boolean
    Public bCertificatesShortMail As Boolean
    Public bLANInstallation As Boolean
    Public bAllUserInstallation As Boolean
    Public bUpdateCAD44INI As Boolean
    Public bUpdateCAD44INIError As Boolean
    Public bOpen2Explorers As Boolean
    Public bOpen2ExplorersCheck As Boolean
    Public bOpenViewer As Boolean 'soll Inventor_View automatisch ge?ffnet werden beim Laden eines unge?ffneten Bauteils
    Public bCertificateHoldUpQuestion As Boolean
    Public bUseInventorViewForCertificates As Boolean
    Public bCheckSciebo As Boolean
    Public bShortCourseIDIsUserName As Boolean
    Public bGroupINIEssential As Boolean
    Public bErrorLog As Boolean
    Public bInitCheck As Boolean
    Public bCreateAddinDir As Boolean
    Public bConsecutiveNumberCheck As Boolean
    Public bHardWareCheck As Boolean
    Public bSoftWareCheck As Boolean
    Public bContentCenterFilesChecked As Boolean
    Public bMatchedDataShown As Boolean
    Public bCAD44FileChecked As Boolean
    Public bWorkElementsDiffNumMatched As Boolean
    Public bSaveNEWFiles As Boolean
    Public bShowErrorValuesToAll As Boolean
    Public bShowVisualCheckCheckBoxToAll As Boolean
    Public bDecimalTranslationNeeded As Boolean
    Public bWriteToGroupFile As Boolean
    Public bClassRoom As Boolean
    Public bCopyNorm As Boolean
    Public bCopyAddIn As Boolean
    Public bCopyService As Boolean
    Public bEnableFeedback As Boolean
    Public bEnableCourseDownloads As Boolean
    Public bEnableParticipantDownloads As Boolean
    Public bBackupHome As Boolean
    Public bBackupGroup As Boolean
    Public bAdminMode As Boolean
    Public bTutorMode As Boolean
    Public bMultiTutorUser As Boolean
    Public bTutorInitatedCertificate As Boolean
    Private bCallerIsAddin As Boolean 'important in CAD44SelectFolderDialog and FolderSelectorDialog to initialize the right Symbols
    Private bDirectoryTransfersInitialized As Boolean
    Public bUseTranslation As Boolean
    Public bBralaNoIsInactive As Boolean
    Public bInventorReleaseSpecials As Boolean
    Public bInitialCheck44Test As Boolean
    Public bForcedInitialCheck44Test As Boolean
    Public bInitialCalcFingerprint As Boolean
    Public bShowCheckResultsMessages As Boolean
    Public bCheck44Reset As Boolean
    Public bSystemRequirementsCheck As Boolean
    Public bCheck44Update As Boolean
    Public bCheck44HideUpdateMessages As Boolean
    Public bDoChecks As Boolean
    Public bShowOptionalCertificates As Boolean
    ''' <summary>
    ''' The integer fields start at 0 unless set. For the mode fields that is the first entry of
    ''' each mode list, and for the wait, threshold and interval fields it differs from the ci...
    ''' defaults of the same stem.
    ''' </summary>
    Public iIniKeyCount As Integer
    Public iFileListCount As Integer
    Public iLevel As Integer
    Public iWaitForView As Integer
    Public iWaitForExplorers As Integer
    Public iMatchingThreshold As Integer
    Public iAdminModeDefaultDuration As Integer
    Public iUpdateInterval As Integer
    Public iLevenshteinThreshold As Integer
    Public iRegValueAddinBehaviour As Integer
    Public iAdminMode As Integer
    Public iTutorRequestMode As Integer
    Public iTutorConnectMode As Integer
    Public iReportTransferMode As Integer
    Public iStartupCommunicationMode As Integer
    Public iActualCAD44INIversion As Integer
    Public iActiveProjectIndex As Integer
    Public iDefaultLevel As Integer
    Public iMaxScoringLevel As Integer
    Public iDefaultPartner5 As Integer
    Public iWrongPasswordCount As Integer
    Public iDialogHeight As Integer
    Public iDialogWidth As Integer
    Public iDebugLevel As Integer
    Public iAddinOpenSemaphore As Integer
    Public iAddinNewSemaphore As Integer
    Public iInventorSetPropertySteps As Integer
    Public iINIVersion As Integer
    Public iCommTestMode As Integer
    Public dTruncDouble As Double
    ''' <summary>
    ''' csSignificantVariation holds "0,0001" with a comma, so turning it into this Double needs a
    ''' comma-decimal culture such as csHomeLocale; a period-decimal culture does not read the comma
    ''' as a decimal point. dTolerableVariation has no constant of its own.
    ''' </summary>
    Public dSignificantVariation As Double
    Public dTolerableVariation As Double
    Public tStartUnix As DateTime
    ''' <summary>
    ''' opOrigin is declared with Dim, so it is Private. Its type is the point type from the
    ''' imported Inventor namespace.
    ''' </summary>
    Dim opOrigin As Inventor.Point
    ''' <summary>
    ''' CAD44culture is the only member here that uses the System.Globalization import.
    ''' </summary>
    Private CAD44culture As CultureInfo
    ''' <summary>
    ''' DialogProgressBar is a public Windows Forms ProgressBar field and stays Nothing until
    ''' assigned.
    ''' </summary>
    Public DialogProgressBar As System.Windows.Forms.ProgressBar

#Region "Windows API/Global Variable(s) for GetPrivateProfileString/WritePrivateProfileString"
    'Get info from Private profile file (ini-File)


    Declare Function GetPrivateProfileString Lib "kernel32.dll" Alias "GetPrivateProfileStringA" (<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpApplicationName As String, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpKeyName As String, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' WritePrivateProfileString uses the ANSI entry point, so section, key and value are converted
    ''' to the system code page, and characters it cannot represent are lost. It writes key=value
    ''' into the section, creating the file or section if needed, and returns non-zero on success.
    ''' Its reader GetPrivateProfileString takes lpReturnedString ByVal As String, which VB's
    ''' Declare copies back. The caller therefore passes a buffer of nSize characters, e.g.
    ''' Space(255), and keeps only as many characters as the call returns.
    ''' </summary>
    Declare Function WritePrivateProfileString Lib "kernel32.dll" Alias "WritePrivateProfileStringA" (<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpApplicationName As String, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpKeyName As String, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpString As String, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' GetPrivateProfileSection fills the buffer with every key=value line of the section, each
    ''' ended by a null character and the whole list by a second one. It returns the count without
    ''' the final null, and splitting that many characters on ChrW(0) gives one entry per line. If
    ''' the buffer is too small, the result is nSize - 2 and the list is cut off.
    ''' </summary>
    Declare Function GetPrivateProfileSection Lib "kernel32.dll" Alias "GetPrivateProfileSectionA" (<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpAppName As String, ByVal lpReturnedString As String, ByVal nSize As Integer, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpFileName As String) As Integer


    ''' <summary>
    ''' DeletePrivateProfileSection binds the same WritePrivateProfileStringA entry point with key
    ''' and value typed as Integer. Passing 0 for both sends null pointers, and a null key makes
    ''' Windows delete the whole section from the file.
    ''' </summary>
    Declare Function DeletePrivateProfileSection Lib "kernel32" _
                       Alias "WritePrivateProfileStringA" _
                       (<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal Section As String, _
                        ByVal NoKey As Integer, _
                        ByVal NoSetting As Integer, _
                        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal FileName As String) As Integer

    ''' <summary>
    ''' The buffer is an IntPtr, so the caller allocates unmanaged memory, e.g. with
    ''' Marshal.AllocHGlobal, and frees it afterwards. The section names come back as ANSI text
    ''' separated by null characters.
    ''' </summary>
    Declare Function GetPrivateProfileSectionNames Lib "kernel32" _
                       Alias "GetPrivateProfileSectionNamesA" _
                       (ByVal lpszReturnBuffer As IntPtr, _
                        ByVal nSize As Integer, _
                        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpFileName As String) As Integer

#End Region

#Region "Windows API/Global Variable(s) for PathIsNetworkPath"
    ''' <summary>
    ''' A non-zero result means the path is a network path: a UNC path starting with csUNCPathStart,
    ''' or a drive letter mapped to a share.
    ''' </summary>
    Declare Function PathIsNetworkPath Lib "shlwapi.dll" Alias "PathIsNetworkPathA" (ByVal pszPath As String) As Long
#End Region

#Region "Windows API/Global Variable(s) for WNetGetConnection"
    ' Retrieve remote name of a connected network resource
    Private Declare Function WNetGetConnection Lib "mpr.dll" Alias "WNetGetConnectionA" (ByVal lpszLocalName As String,
         ByVal lpszRemoteName As String, ByRef cbRemoteName As Integer) As Integer

#End Region

#Region "Windows API/Global Variable(s) for GetWindow"
    ''' <summary>
    ''' GetWindow returns the handle of the window related to hWnd in the way wCmd selects, or 0
    ''' when there is none.
    ''' </summary>
    Private Declare Function GetWindow Lib "user32" (ByVal hWnd As Long, ByVal wCmd As Long) As Long
#End Region

#Region "Windows API/Global Variable(s) for FindWindow"
    ''' <summary>
    ''' FindWindow returns the handle of a top-level window whose class and title match; Nothing for
    ''' either argument matches any value. It returns 0 when no window matches.
    ''' </summary>
    Declare Function FindWindow Lib "user32" Alias "FindWindowA" (<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpClassName As String, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpWindowName As String) As Long
#End Region


End Class
