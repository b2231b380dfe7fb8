' Helper routines for the Inventor add-in server: they append a note about a tested design
' parameter to message text, record a property's origin before overwriting a variable, and strip
' the workspace prefix from file paths. A testing region lists and runs Inventor control
' definitions by internal name.
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System
Imports Microsoft.Win32

Namespace bralano
Partial Public Class StandardAddInServer
    Implements Inventor.ApplicationAddInServer

#Region "Class-Field"
    ' Inventor application object.

    Private Function AddDesignParameterTested(ByVal psInput As String) As String
        ' The note is appended only when a test value is set; otherwise the input comes back
        ' unchanged.
        If cad44instance.isNotEmpty(cad44instance.sDesignParameterTestValue) Then
            psInput = psInput & vbNewLine & vbNewLine & cad44instance.GetText("Tested_Design_Parameter_Value", "Es wurde " & cad44instance.sDesignParameter & " = " & GetValueDesignParameter() & " (" & cad44instance.sDesignParameterTestValue & ") getestet.", cad44instance.sDesignParameter, GetValueDesignParameter(), cad44instance.sDesignParameterTestValue)
        End If
        AddDesignParameterTested = psInput
    End Function

    Private Sub SetPropertyWithBackup(ByVal psFile As String, ByVal psProperty As String, ByVal psValue As String, ByRef psVariable As String)
        ' SetOrigins must run first so it still sees the variable's old value before the ByRef
        ' assignment replaces it.
        SetOrigins(psFile, psProperty, psVariable)
        psVariable = psValue
    End Sub

    Private Function DeleteWorkSpacePath(ByVal psFile As String) As String
        Dim lsFile As String
        lsFile = psFile.ToLower
        ' The match ignores case, and Replace removes every occurrence, not only a leading one.
        lsFile = lsFile.Replace(GetWorkSpacePath().ToLower, "")
        ' Für UNC-Files
        If lsFile.StartsWith(GetWorkSpacePathUNC().ToLower) Then lsFile = lsFile.Replace(GetWorkSpacePathUNC().ToLower, "")
        ' If nothing was stripped, the caller gets the path in its original casing.
        If cad44instance.areEqual(lsFile, psFile.ToLower) Then
            DeleteWorkSpacePath = psFile
        Else
            ' The remainder is cut from the original string to keep its casing. For example,
            ' "W:\Proj\A.ipt" with workspace "w:\proj" leaves "\a.ipt" (6 characters), and Right
            ' returns "\A.ipt".
            DeleteWorkSpacePath = Microsoft.VisualBasic.Right(psFile, lsFile.Length())
        End If
    End Function

#End Region

#Region "Testing"

    Public Sub FindCommandByInternalNameA(app As Inventor.Application, CommName As String)
        'Iterate through all command definitions and output the matching ones to the console
        Dim ctrlDefs As Inventor.ControlDefinitions = app.CommandManager.ControlDefinitions
        Dim ctrlDef As Inventor.ControlDefinition
        For Each ctrlDef In ctrlDefs
            ' Das folgende Makro, liefert mir den Internen Name
            ' AppAllWorkfeaturesCmd = Alle im Arbeitsraum erzeugen
            ' FeatCrv3MiddleCmd
            If InStr(ctrlDef.InternalName, CommName) <> 0 Then
                Console.WriteLine("[Internal Name]" & ctrlDef.InternalName & " [Description]" & ctrlDef.DescriptionText)
            End If
        Next
    End Sub
    Public Sub TestCommandName()
        FindCommandByInternalName(m_inventorApplication, "AppAllWorkfeaturesCmd")
    End Sub
    Public Sub TestCommand()
        m_inventorApplication.CommandManager.ControlDefinitions("AppAllWorkfeaturesCmd").Execute()
    End Sub

#End Region

End Class
End Namespace
