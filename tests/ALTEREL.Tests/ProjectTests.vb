''' <summary>
''' Checks how ALTEREL answers project lookups from the [Projekte] table of the shipped general INI,
''' and how it builds the file lists of a certificate section. One started instance serves the whole
''' method, so the order of steps matters. Several steps change that instance's state before the
''' next call. asProjects is overwritten to provoke the configuration dialog, iActiveProjectIndex
''' picks the project whose number replaces ~PEXT, and asFileList, iFileListCount and iIniKeyCount
''' are reset before GetIniSectionFiles and GetNewFileIniValue use them.
''' </summary>
Public Class ProjectTests

    ''' <summary>
    ''' Projekttabelle [Projekte] der allgemeinen INI (Hubwagen44 und sein Nachfolger Hubwagen45, Typ
    ''' T im Heimordner), Dateilisten der Testatabschnitte, Vorlagen und angezeigte Dateitypen.
    ''' </summary>
    <Fact>
    Public Sub ProjectTableAnswersLookups()
        Using oSettings As New ShippedSettings
            Dim oAlterel As Global.ALTEREL.ALTEREL = oSettings.Start()
            Dim sHome As String = oSettings.sRoot & "\home\"

            ' Project names match regardless of case ("hubwagen44", "HUBWAGEN44"), the style
            ' library path comes back lowercased, and an unknown project such as Hubwagen46 gives
            ' "".
            Assert.Equal(sHome & "Hubwagen44\", oAlterel.GetProjectPath("hubwagen44"))
            Assert.Equal("T", oAlterel.GetTestatType("Hubwagen45"))
            Assert.Equal("RGB(255,128,0)", oAlterel.GetProjectColour("Hubwagen45"))
            Assert.Equal("Hubwagen44", oAlterel.GetProjectPredecessor("Hubwagen45"))
            Assert.Equal("Hubwagen", oAlterel.GetProjectType("Hubwagen44"))
            Assert.Equal("Hubwagen44.ipj:Normteile$.\normteile", oAlterel.GetProjectWorkGroupPaths("Hubwagen44"))
            Assert.Equal(Path.GetFullPath(sHome & "Hubwagen44\Vorlagen\"), oAlterel.GetProjectTemplatePath("Hubwagen44"))
            Assert.Equal((sHome & "Vorlagen44\Farben44.adsklib").ToLower(), oAlterel.GetProjectStyleLib("HUBWAGEN44"))
            Assert.Equal("None", oAlterel.GetProjectStyleLib("Hubwagen45"))
            Assert.Equal("", oAlterel.GetProjectPath("Hubwagen46"))

            ' GetDesignParameterValues returns nothing; it fills sDesignParameter,
            ' sDesignParameterStartupValue and asDesignParameterOtherValues on the instance, and
            ' for an unknown project it leaves sDesignParameter empty.
            oAlterel.GetDesignParameterValues("Hubwagen44")
            Assert.Equal({"Hubhoehe", "100"}, {oAlterel.sDesignParameter, oAlterel.sDesignParameterStartupValue})
            Assert.Equal({"100", "150", "200"}, oAlterel.asDesignParameterOtherValues)
            oAlterel.GetDesignParameterValues("Hubwagen45")
            Assert.Equal({"Hubhoehe", "150"}, {oAlterel.sDesignParameter, oAlterel.sDesignParameterStartupValue})
            ' Column 10 of row 1 holds Hubwagen45's design parameter entry, the dialog names
            ' Hubwagen45, and row 1 is also the one iActiveProjectIndex = 1 selects below.
            oAlterel.asProjects(1, 10) = "Hubhoehe"         'unvollständig: ohne Startwert und Werte
            Using oDialogs As New DialogAnswers()
                oAlterel.GetDesignParameterValues("Hubwagen45")
                Assert.Equal({"Configuration error in project Hubwagen45"}, oDialogs.asShown)
            End Using
            oAlterel.GetDesignParameterValues("Hubwagen46")
            Assert.Equal("", oAlterel.sDesignParameter)

            ' Until iActiveProjectIndex is set, "~PEXT" stays in the name; with index 1 it becomes
            ' "45".
            Assert.Equal("rahmen~PEXT.ipt", oAlterel.ReplaceProjectExtension("rahmen~PEXT.ipt"))
            oAlterel.iActiveProjectIndex = 1
            Assert.Equal("rahmen45.ipt", oAlterel.ReplaceProjectExtension("rahmen~PEXT.ipt"))

            ' Dateien eines Testats (File001, File002 ... "Datei:Zweitdatei", %Vorname% ersetzt)
            oAlterel.INI_WriteValue("Hubwagen.I", "File001", "rahmen\rahmen~PEXT.ipt:rahmen\%Vorname%_rahmen.ipt", oSettings.sGeneralIni)
            oAlterel.INI_WriteValue("Hubwagen.I", "File002", "hubwagen.iam", oSettings.sGeneralIni)
            Assert.True(oAlterel.SameDirectory("Hubwagen.I", "T"))
            Assert.False(oAlterel.SameDirectory("Hubwagen.I", "S"))
            ' GetIniSectionFiles adds to asFileList at iFileListCount, so both are prepared first.
            ' The "Datei:Zweitdatei" pair in File001 gives two entries, so two keys give three
            ' files, lowercased, under "C:\Kurs\", with ~PEXT and %Vorname% replaced.
            ReDim oAlterel.asFileList(9)
            oAlterel.iFileListCount = 0
            oAlterel.GetIniSectionFiles("Hubwagen.I", "C:\Kurs\", "T")
            Assert.Equal(3, oAlterel.iFileListCount)
            Assert.Equal({"c:\kurs\rahmen\rahmen45.ipt", "c:\kurs\rahmen\anna_rahmen.ipt", "c:\kurs\hubwagen.iam"}, oAlterel.asFileList.Take(3))
            ' GetNewFileIniValue replaces ~PEXT in File001's value but keeps %Vorname%.
            oAlterel.iIniKeyCount = 0
            Assert.Equal("rahmen\rahmen45.ipt:rahmen\%Vorname%_rahmen.ipt", oAlterel.GetNewFileIniValue("Hubwagen.I"))

            Assert.True(oAlterel.isTemplateFile("C:\Vorlagen\Default44.ipt"))
            Assert.False(oAlterel.isTemplateFile("C:\Vorlagen\rahmen.ipt"))
            Assert.True(oAlterel.showFileType("idw"))
            Assert.False(oAlterel.showFileType("xlsx"))
        End Using
    End Sub

End Class
