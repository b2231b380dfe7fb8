Public Class AdminModeTests

    ''' <summary>
    ''' Admin-Modus 2-5: AdminMode.ini in AdminDataPath gilt, solange Till in der Zukunft liegt und
    ''' HASH dazu passt; WriteAdminModeINI schreibt sie (0 = 100000 Minuten). Ein Addin prüft immer
    ''' im Modus 0 (Stick) und übergeht die Datei.
    ''' </summary>
    <Fact>
    Public Sub AdminModeIniFromWriterHoldsUntilTill()
        Using oSettings As New ShippedSettings
            File.WriteAllText(oSettings.sGeneralIni, File.ReadAllText(oSettings.sGeneralIni).Replace("AdminMode=0", "AdminMode=2"))
            Dim oTool As Global.ALTEREL.ALTEREL = oSettings.Start(False, "CAD44tool")
            Dim sFile As String = oTool.sAdminDataPath & "AdminMode.ini"
            Assert.False(oTool.bAdminMode)

            Assert.InRange(oTool.DetermineTimeInSeconds(60) - oTool.DetermineTimeInSeconds(), 3599, 3601)
            Assert.True(CBool(oTool.WriteAdminModeINI(sFile, 0)))
            Assert.InRange(CInt(oTool.INI_ReadValue("AdminMode", "Till", "", sFile)) - oTool.DetermineTimeInSeconds(100000), -2, 0)
            Assert.True(oTool.isAdminMode())
            Assert.True(oSettings.Start(False, "CAD44tool").bAdminMode)
            Assert.False(oSettings.Start().bAdminMode)

            ' Till ohne passenden HASH verlängert, oder abgelaufen
            oTool.INI_WriteValue("AdminMode", "Till", CStr(oTool.DetermineTimeInSeconds(200000)), sFile)
            Assert.False(oTool.isAdminMode())
            Assert.True(CBool(oTool.WriteAdminModeINI(sFile, -1)))
            Assert.False(oTool.isAdminMode())
        End Using
    End Sub

    ''' <summary>
    ''' Admin-Modus 1: ohne Datei \Parameter+Hubwagen.ipt auf einem Laufwerk kein Admin-Modus, und
    ''' WriteAdminFile meldet das fehlende Laufwerk. (Der Test legt keine solche Datei an.)
    ''' </summary>
    <Fact>
    Public Sub AdminStickIsRequiredAndWriteAdminFileNamesAMissingOne()
        Using oSettings As New ShippedSettings
            File.WriteAllText(oSettings.sGeneralIni, File.ReadAllText(oSettings.sGeneralIni).Replace("AdminMode=0", "AdminMode=1"))
            Assert.False(oSettings.Start(False, "CAD44tool").bAdminMode)
            Using oDialogs As New DialogAnswers()
                Assert.False(oSettings.Start(False, "CAD44tool").WriteAdminFile("mbetreuer", "L:"))
                Assert.Contains("L:\Parameter+Hubwagen.ipt", oDialogs.asShown.Single())
            End Using
        End Using
    End Sub

End Class
