Public Class NetworkTests

    ''' <summary>
    ''' Netzlaufwerke aus [Netzwerkpfade-PPS] der allgemeinen INI, einem eigenen [Netzwerkpfade] der
    ''' Teilnehmer-INI (gilt dann allein), "net use" (T: \\cad44srv\alterel) und "subst" (H: => T:\home);
    ''' was gefunden wird, vermerkt die Teilnehmer-INI einmal unter [Netzwerkpfade-PPS]. Dazu
    ''' relative Pfade und offene Fenster.
    ''' </summary>
    <Fact>
    Public Sub NetworkPathsAndWindowsAreFound()
        Using oSettings As New ShippedSettings
            Dim oAlterel As Global.ALTEREL.ALTEREL = oSettings.Start()

            Assert.Equal("\\cad44srv\alterel\home\Hubwagen44\rahmen.ipt", oAlterel.Translate2UNC("H:\Hubwagen44\rahmen.ipt"))
            Assert.Equal("\\srv\kurs\a.ipt", oAlterel.Translate2UNC("\\srv\kurs\a.ipt"))
            Assert.Equal("Q:\a.ipt", oAlterel.Translate2UNC("Q:\a.ipt"))
            Assert.Equal("", oAlterel.Translate2UNC("1:\a.ipt"))
            Assert.Equal("Q:\a.ipt", oAlterel.TranslateSubst("Q:\a.ipt"))

            oAlterel.INI_WriteValue("Netzwerkpfade-PPS", "S", "\\kursserver\daten;", oSettings.sGeneralIni)
            oAlterel.FillNetworkMapping()
            Assert.Equal("\\kursserver\daten\x.ipt", oAlterel.Translate2UNC("S:\x.ipt"))
            Assert.Equal("\\cad44srv\alterel\home;t:\home", oAlterel.INI_ReadValue("Netzwerkpfade-PPS", "H", "", oSettings.sUserIni))
            oAlterel.INI_WriteValue("Netzwerkpfade", "H", "\\kursserver\heim;", oSettings.sUserIni)
            oAlterel = oSettings.Start()                'schon beim Start gilt die Teilnehmer-INI
            Assert.Equal("\\kursserver\heim\Hubwagen44", oAlterel.Translate2UNC("H:\Hubwagen44"))
            Assert.Equal("S:\x.ipt", oAlterel.Translate2UNC("S:\x.ipt"))
            Assert.Equal("\\cad44srv\alterel\home;t:\home", oAlterel.INI_ReadValue("Netzwerkpfade-PPS", "H", "", oSettings.sUserIni))

            Assert.Equal(Path.Combine("sub", "b.ipt"), CStr(oAlterel.GetRelativePath(Path.Combine(oSettings.sRoot, "a.ipt"), Path.Combine(oSettings.sRoot, "sub", "b.ipt"))))

            Assert.False(oAlterel.ExistsWindow("ALTEREL Fenstertest"))
            Using oForm As New Form With {.Text = "ALTEREL Fenstertest"}
                oForm.Show()
                Application.DoEvents()
                Assert.True(oAlterel.ExistsWindow("alterel fenstertest"))
            End Using
        End Using
    End Sub

End Class
