Imports System.Security.Cryptography

Public Class Simple3DesTests

    ''' <summary>
    ''' TripleDES mit einem Schlüsselwort: derselbe Schlüssel entschlüsselt, ein anderer nicht; ein
    ''' Text, der kein Base64 ist, kommt unverändert zurück (auf Wunsch mit Meldung).
    ''' </summary>
    <Fact>
    Public Sub TextIsEncryptedAndDecryptedWithItsKey()
        Dim sPlain As String = "Passwort für mbetreuer"
        Dim sCipher As String = New Global.ALTEREL.Simple3Des("Hubwagen44").EncryptData(sPlain)

        Assert.NotEqual(sPlain, sCipher)
        Assert.Equal(sPlain, New Global.ALTEREL.Simple3Des("Hubwagen44").DecryptData(sCipher, False))
        Dim sWrongKey As String = Nothing
        Try
            sWrongKey = New Global.ALTEREL.Simple3Des("Hubwagen45").DecryptData(sCipher, False)
        Catch ex As CryptographicException
        End Try
        Assert.NotEqual(sPlain, sWrongKey)

        Assert.Equal("kein Base64!", New Global.ALTEREL.Simple3Des("Hubwagen44").DecryptData("kein Base64!", False))
        Using oDialogs As New DialogAnswers()
            Assert.Equal("kein Base64!", New Global.ALTEREL.Simple3Des("Hubwagen44").DecryptData("kein Base64!", True))
            Assert.Single(oDialogs.asShown)
        End Using
    End Sub

End Class
