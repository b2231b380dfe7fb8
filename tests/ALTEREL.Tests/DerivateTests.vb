''' <summary>
''' Checks ALTEREL's derivation helpers on fixed names. DetermineDerivatedFile inserts a character
''' before the file name's middle sign, DetermineDerivateChar reads that character back, and
''' DeDerivateFile removes it. The ReplaceMiddleSign functions swap middle signs. Each assertion
''' pairs an input with its expected output, so any change to these rules shows up here.
''' </summary>
Public Class DerivateTests

    ''' <summary>
    ''' Abgeleitete Dateien (frühere Versionen): das Ableitungszeichen steht im Dateinamen vor dem
    ''' Mittelzeichen (?, !, + oder _; "?" nimmt das erste davon), ohne Mittelzeichen vor dem Punkt.
    ''' Zeichen in Ordnernamen zählen nicht.
    ''' </summary>
    <Fact>
    Public Sub DerivateCharIsAddedFoundAndRemoved()
        Using oSettings As New ShippedSettings
            Dim oAlterel As Global.ALTEREL.ALTEREL = oSettings.Start()

            Assert.Equal("C:\Kurs_1\rahmen\4711a_zb.ipt", oAlterel.DetermineDerivatedFile("C:\Kurs_1\rahmen\4711_zb.ipt", "a", "_"))
            Assert.Equal("C:\Kurs_1\rahmen\4711b!zb.ipt", oAlterel.DetermineDerivatedFile("C:\Kurs_1\rahmen\4711!zb.ipt", "b", "?"))
            ' A fourth argument also changes the middle sign: 4711_zb.ipt with c and '+' gives
            ' 4711c+zb.ipt.
            Assert.Equal("4711c+zb.ipt", oAlterel.DetermineDerivatedFile("4711_zb.ipt", "c", "_", "+"))
            Assert.Equal("rahmend.ipt", oAlterel.DetermineDerivatedFile("rahmen.ipt", "d", "_"))

            Assert.Equal("a", oAlterel.DetermineDerivateChar("C:\Kurs_1\rahmen\4711a_zb.ipt", "_"))
            Assert.Equal("b", oAlterel.DetermineDerivateChar("C:\Kurs_1\rahmen\4711b!zb.ipt", "?"))
            Assert.Equal("b", oAlterel.DetermineDerivateChar("hubwagen44\hubwagenb.iam", "?"))

            Assert.Equal("C:\Kurs_1\rahmen\4711_zb.ipt", oAlterel.DeDerivateFile("C:\Kurs_1\rahmen\4711a_zb.ipt", "_"))
            Assert.Equal("C:\Kurs_1\rahmen\4711!zb.ipt", oAlterel.DeDerivateFile("C:\Kurs_1\rahmen\4711b!zb.ipt", "?"))
            Assert.Equal("4711_zb.ipt", oAlterel.DeDerivateFile("4711c+zb.ipt", "+", "_"))
            Assert.Equal("rahmen.ipt", oAlterel.DeDerivateFile("rahmend.ipt", "_"))

            ' Traced: in a!b_c_d the '!' and the first '_' become '?', while the last '_' stays.
            ' The '_' in the folder name Kurs_1 is left untouched.
            Assert.Equal("C:\Kurs_1\a?b?c_d.ipt", oAlterel.ReplaceMiddleSignFile("C:\Kurs_1\a!b_c_d.ipt", "?"))
            Assert.Equal("C:\Kurs+1\4711_zb.ipt", oAlterel.ReplaceMiddleSignFile("C:\Kurs+1\4711+zb.ipt"))
            Assert.Equal("pa_b!c.ipt", oAlterel.ReplaceCAD44MiddleSignPath("pa_b_c.ipt", "!"))
        End Using
    End Sub

End Class
