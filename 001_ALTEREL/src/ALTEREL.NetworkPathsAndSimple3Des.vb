Imports System.IO
Imports System.Drawing.Image
Imports System.Media
Imports System.Windows.Forms.VisualStyles
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.Security.Cryptography
Imports System.Text
Imports Microsoft.VisualBasic.Constants
Partial Public Class ALTEREL
    ''' <summary>
    ''' Fills asNetworkMapping, one row per drive letter from A, with column 0 as "A:", column 1 as
    ''' the network path and column 2 as the subst target. Sources are tried in this order: INI
    ''' file, registry, net use, subst. A later source only fills cells that are still empty.
    ''' </summary>
    Public Sub FillNetworkMapping()
        Dim sOut As String = ""
        Dim sNetpath As String = ""
        Dim sDrive As String = ""
        Dim sResult As String = ""
        Dim iIdx As Integer = 0
        Dim sSection As String = "Netzwerkpfade-" & sCourseEnvironment
        Dim sIniFile As String = sGeneralIniFile
        Dim bWrite As Boolean = True
        ' The personal section [Netzwerkpfade] in the user INI overrides the environment section.
        ' Results are written back only when a user INI exists and has no such section.
        If isNotEmpty(sUserIniFile) Then
            If My.Computer.FileSystem.FileExists(sUserIniFile) Then
                If INI_ExistsSection("Netzwerkpfade", sUserIniFile) Then
                    sSection = "Netzwerkpfade"
                    sIniFile = sUserIniFile
                    bWrite = False
                End If
            Else
                bWrite = False
            End If
        Else
            bWrite = False
        End If
        Dim iPos As Integer
        For iPos = 0 To asNetworkMapping.GetUpperBound(0)
            asNetworkMapping(iPos, 0) = Chr(iPos + &H41) & ":"
            ' The appended ";" makes Split return at least two elements, so asPaths(1) always
            ' exists: "\\srv\share" gives "\\srv\share" and "".
            sResult = INI_ReadValue(sSection, Chr(&H41 + iPos), "", sIniFile) & ";"
            Dim asPaths() As String = sResult.Split(CChar(";"))
            asNetworkMapping(iPos, 1) = asPaths(0)
            asNetworkMapping(iPos, 2) = asPaths(1)
        Next
        For iPos = 0 To asNetworkMapping.GetUpperBound(0)
            If isEmpty(asNetworkMapping(iPos, 1)) Then
                sNetpath = CStr(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Network\" & Chr(iPos + &H41), csUserNetworkRemotePath, ""))
                ' Registry.GetValue returns Nothing when the key for that letter is missing.
                If sNetpath IsNot Nothing Then
                    asNetworkMapping(iPos, 1) = sNetpath
                End If
            End If
        Next
        Dim pInfo As ProcessStartInfo
        Dim objProc As New Process()
        pInfo = objProc.StartInfo
        pInfo.FileName = "net"
        pInfo.Arguments = "use"
        pInfo.UseShellExecute = False
        pInfo.RedirectStandardOutput = True
        pInfo.CreateNoWindow = True

        objProc.Start()
        sOut = objProc.StandardOutput.ReadToEnd()
        objProc.WaitForExit()
        If objProc.ExitCode < 1 Then
            Dim asNetTable() As String = Split(sOut, vbCrLf, , CompareMethod.Text)
            For Each sLine As String In asNetTable
                ' Mid and Replace reduce a status line to "X:" followed by the remote path. Only
                ' lines with a drive letter in the second column are used.
                If sLine.StartsWith(csOK) Then
                    sLine = Mid(sLine, 3)
                    sLine = sLine.Replace("Microsoft Windows Network", "")
                    sLine = sLine.Trim()
                    If areEqual(Mid(sLine, 2, 1), ":") Then
                        sDrive = Left(sLine, 1)
                        sNetpath = Mid(sLine, 3).Trim()
                        ' The letter selects the row, e.g. "Z" gives &H5A - &H41 = 25.
                        iIdx = AscW(sDrive.ToUpper()) - &H41
                        If isEmpty(asNetworkMapping(iIdx, 1)) Then
                            asNetworkMapping(iIdx, 1) = sNetpath.ToLower
                        End If
                    End If
                End If
            Next
        End If

        ' The same Process object is reused for the second run, so only the settings for subst are
        ' changed.
        pInfo = objProc.StartInfo
        pInfo.FileName = "subst"
        pInfo.Arguments = ""
        pInfo.UseShellExecute = False
        pInfo.RedirectStandardOutput = True
        pInfo.CreateNoWindow = True

        objProc.Start()
        sOut = objProc.StandardOutput.ReadToEnd()
        objProc.WaitForExit()
        If objProc.ExitCode < 1 Then
            Dim asNetTable() As String = Split(sOut, vbCrLf, , CompareMethod.Text)
            For Each sEntry As String In asNetTable
                If isNotEmpty(sEntry) Then
                    iIdx = AscW(Left(sEntry, 1)) - &H41
                    If isEmpty(asNetworkMapping(iIdx, 2)) Then
                        ' Subst prints lines such as "S:\: => C:\Daten". Skipping eight characters
                        ' leaves "c:\daten".
                        asNetworkMapping(iIdx, 2) = Mid(sEntry.ToLower, 9)
                    End If
                End If
            Next
        End If
        objProc.Dispose()
        If bWrite Then
            ' Writing happens only the first time, while the environment section does not yet
            ' exist.
            bWrite = Not INI_ExistsSection("Netzwerkpfade-" & sCourseEnvironment, sUserIniFile)
        End If
        For iPos = 0 To asNetworkMapping.GetUpperBound(0)
            If isEmpty(asNetworkMapping(iPos, 1)) Then
                If isNotEmpty(asNetworkMapping(iPos, 2)) Then
                    ' Resolves a subst drive through the drive it points to. If S has "z:\kurs"
                    ' and Z has "\\srv\share", S gets "\\srv\share\kurs", because Mid from 3 drops
                    ' "z:".
                    iIdx = AscW(Left(asNetworkMapping(iPos, 2).ToUpper, 1)) - &H41
                    If isNotEmpty(asNetworkMapping(iIdx, 1)) Then
                        asNetworkMapping(iPos, 1) = asNetworkMapping(iIdx, 1) & Mid(asNetworkMapping(iPos, 2), 3)
                    End If
                End If
            End If
            If bWrite Then INI_WriteValue("Netzwerkpfade-" & sCourseEnvironment, Left(asNetworkMapping(iPos, 0), 1), asNetworkMapping(iPos, 1) & ";" & asNetworkMapping(iPos, 2), sUserIniFile)
        Next
    End Sub
    ''' <summary>
    ''' Builds a path to psEndFile relative to the folder of psStartFile. It climbs one folder per
    ''' loop pass and adds "..\" each time. Example: start C:\a\b\f.txt and end C:\a\c\g.txt give
    ''' "..\c\g.txt".
    ''' </summary>
    Public Function GetRelativePath(ByVal psStartFile As String, ByVal psEndFile As String)
        Dim sStartPath As String = My.Computer.FileSystem.GetFileInfo(psStartFile).FullName
        sStartPath = My.Computer.FileSystem.GetFileInfo(sStartPath).DirectoryName
        Dim sEndPath As String = My.Computer.FileSystem.GetFileInfo(psEndFile).FullName
        Dim sResult As String = ""
        Dim iPos As Integer = sStartPath.Length
        Do While Not sEndPath.StartsWith(sStartPath) And isNotEmpty(sStartPath) And iPos > -1
            iPos = sStartPath.LastIndexOf("\")
            If iPos > -1 Then
                sStartPath = Left(sStartPath, iPos)
                sResult = sResult & "..\"
            End If
        Loop
        ' iPos is -1 when no common prefix was found, e.g. on another drive. In that case the end
        ' file is returned as given.
        If iPos > -1 Then
            sEndPath = sEndPath.Replace(sStartPath, "").TrimStart(Path.DirectorySeparatorChar)
            sResult = sResult & sEndPath
        Else
            sResult = psEndFile
        End If
        Return sResult

    End Function
End Class
Public NotInheritable Class Simple3Des
    Private TripleDes As New TripleDESCryptoServiceProvider
    ''' <summary>
    ''' SHA1 yields 20 bytes. ReDim Preserve cuts the hash to the requested length or pads it with
    ''' zero bytes. With the default 192-bit 3DES key that is 24 bytes, and with the 64-bit block it
    ''' is 8 bytes for the IV.
    ''' </summary>
    Private Function TruncateHash(ByVal key As String, ByVal length As Integer) As Byte()
        Dim sha1 As New SHA1CryptoServiceProvider

        ' Hash the key 
        Dim keyBytes() As Byte = System.Text.Encoding.Unicode.GetBytes(key)
        Dim hash() As Byte = sha1.ComputeHash(keyBytes)

        ' Truncate or pad the hash 
        ReDim Preserve hash(length - 1)
        Return hash
    End Function
    Sub New(ByVal key As String)
        ' Initialize the crypto provider.
        TripleDes.Key = TruncateHash(key, TripleDes.KeySize \ 8)
        ' The IV comes from a constant input, so every instance uses the same IV. Text encrypted
        ' by one instance decrypts in any instance built with the same key.
        TripleDes.IV = TruncateHash("", TripleDes.BlockSize \ 8)
    End Sub

    ''' <summary>
    ''' The plaintext is encoded as UTF-16 bytes. The result is Base64, so it can be stored as an
    ''' INI value.
    ''' </summary>
    Public Function EncryptData( _
        ByVal plaintext As String) As String

        ' Convert the plaintext string to a byte array.
        Dim plaintextBytes() As Byte = System.Text.Encoding.Unicode.GetBytes(plaintext)

        ' Create the stream.
        Dim ms As New System.IO.MemoryStream
        ' Create the encoder to write to the stream.
        Dim encStream As New CryptoStream(ms, _
            TripleDes.CreateEncryptor(), System.Security.Cryptography.CryptoStreamMode.Write)

        ' Use the crypto stream to write the byte array to the stream.
        encStream.Write(plaintextBytes, 0, plaintextBytes.Length)
        ' FlushFinalBlock writes the padded last block. Without it, ms would lack the final bytes.
        encStream.FlushFinalBlock()

        ' Convert the encrypted stream to a printable string.
        Return Convert.ToBase64String(ms.ToArray)
    End Function

    Public Function DecryptData( _
        ByVal encryptedtext As String, ByVal pbShowErrorMessage As Boolean) As String
        Dim encryptedBytes As Byte()

        ' Convert the encrypted text string to a byte array.
        Try
            ' Text that is not valid Base64 is returned unchanged, so values stored unencrypted
            ' still pass through DecryptData.
            encryptedBytes = Convert.FromBase64String(encryptedtext)
        Catch
            If pbShowErrorMessage Then
                MsgBox("Encrypted text " & encryptedtext & " is erroneous")
            End If
            Return encryptedtext
        End Try

        ' Create the stream.
        Dim ms As New System.IO.MemoryStream
        ' Create the decoder to write to the stream.
        Dim decStream As New CryptoStream(ms, _
            TripleDes.CreateDecryptor(), System.Security.Cryptography.CryptoStreamMode.Write)

        ' Use the crypto stream to write the byte array to the stream.
        decStream.Write(encryptedBytes, 0, encryptedBytes.Length)
        ' A wrong key or damaged data makes the padding check fail here with a
        ' CryptographicException. That exception is not caught in this method.
        decStream.FlushFinalBlock()
        ' Convert the plaintext stream to a string.
        Return System.Text.Encoding.Unicode.GetString(ms.ToArray)
    End Function
End Class
