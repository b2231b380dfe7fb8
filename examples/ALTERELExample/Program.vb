Module Program

    ''' <summary>
    ''' Legt ALTEREL wie ein Aufrufer an (Befehlszeile, Programmname) und gibt aus, was die
    ''' Bibliothek aus ALTEREL.ini und Testat.ini gelesen hat. Rückgabe 1, wenn der Start scheitert.
    ''' </summary>
    Function Main() As Integer
        Dim oALTEREL As New ALTEREL.ALTEREL(My.Application.CommandLineArgs, "ALTERELExample")

        If oALTEREL.bBralaNoIsInactive Or Not oALTEREL.bInitOK Then
            Console.WriteLine("ALTEREL ist inaktiv, der Start ist gescheitert.")
            Return 1
        End If

        Console.WriteLine("Allgemeine INI:     " & oALTEREL.sGeneralIniFile)
        Console.WriteLine("Teilnehmer-INI:     " & oALTEREL.sUserIniFile)
        Console.WriteLine("Kurs-ID:            " & oALTEREL.CourseID())
        Console.WriteLine("Projekt Hubwagen44: " & oALTEREL.GetProjectPath("Hubwagen44"))
        Console.WriteLine("Laufwerk H:\ (UNC): " & oALTEREL.Translate2UNC("H:\"))
        Console.WriteLine("Text:               " & oALTEREL.GetText("Kurs_Willkommen", "Willkommen im Kurs."))
        Return 0
    End Function

End Module
