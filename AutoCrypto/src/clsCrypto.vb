Option Explicit On

Imports System.IO
Imports System.Text
Imports System.Security.Cryptography

''' <summary>
''' Rijndael engine shared by every key, file and settings job. SaltIVFile and Password are set by
''' the caller before each call. Failures come back as False, "" or -1 and the caller shows its own
''' message; only ExportEncSaltIVFileWithPswd throws.
''' </summary>
Public Class clsCrypto

    ' 鍵ファイル: 識別子 + Salt(16) + IV(16)
    Private Shared ReadOnly c_KeyMark As Byte() = Encoding.ASCII.GetBytes("ACKEY1")
    ' エクスポート鍵: 識別子 + RSA(パスワード) + RSA(鍵ファイル)
    Private Shared ReadOnly c_ExportMark As Byte() = Encoding.ASCII.GetBytes("ACKEYX")
    ' 暗号化ファイル: 識別子 + モード + [Salt + IV] + 照合値(32) + 暗号文
    Private Shared ReadOnly c_DataMark As Byte() = Encoding.ASCII.GetBytes("ACDAT1")
    ''' <summary>
    ''' The same 16-byte length serves for both the salt and the IV, so a key file is 6 mark bytes
    ''' plus 32 random bytes, 38 in all, and IsKeyFile accepts only that exact size.
    ''' </summary>
    Private Const c_SaltLength As Integer = 16
    ''' <summary>
    ''' The check value is the 32 bytes that the key derivation yields right after the 32-byte key.
    ''' OpenHeader compares it against the header to reject a wrong password or key file before any
    ''' ciphertext is read.
    ''' </summary>
    Private Const c_CheckLength As Integer = 32
    ''' <summary>
    ''' A key-mode header is 6 + 1 + 32 = 39 bytes. A password-mode header also carries the salt and
    ''' IV, giving 6 + 1 + 16 + 16 + 32 = 71 bytes before the ciphertext.
    ''' </summary>
    Private Const c_ModeKey As Byte = 1
    Private Const c_ModePassword As Byte = 0

    ''' <summary>
    ''' Every key-mode call reads the key file named here through LoadSaltIV, so it must be set
    ''' before EncryptData, DecryptData or the config methods run in key mode.
    ''' </summary>
    Private strSaltIVFile As String = ""
    ''' <summary>
    ''' Read through Trim by both CreateRijndael and ExportEncSaltIVFileWithPswd, so leading and
    ''' trailing spaces never affect the derived key or the exported password.
    ''' </summary>
    Private strPassword As String = ""

    ''' <summary>Only "Rijndael" is asked for.</summary>
    Public Sub New(ByVal strAlgorithm As String)
    End Sub

    Public Property SaltIVFile() As String
        Get
            Return strSaltIVFile
        End Get
        Set(ByVal value As String)
            strSaltIVFile = value
        End Set
    End Property

    Public Property Password() As String
        Get
            Return strPassword
        End Get
        Set(ByVal value As String)
            strPassword = value
        End Set
    End Property

#Region "鍵ファイル"
    ''' <summary>Writes a new key file holding a random salt and IV.</summary>
    Public Function CreateSaltIVFile(ByVal strPath As String) As Boolean
        Try
            ' The first 16 random bytes become the salt and the last 16 the IV, matching the
            ' offsets LoadSaltIV slices at.
            Dim bytBody(2 * c_SaltLength - 1) As Byte
            Using rng As New RNGCryptoServiceProvider()
                rng.GetBytes(bytBody)
            End Using
            ' Any I/O failure falls through to the catch, so the caller sees only False.
            File.WriteAllBytes(strPath, Join(c_KeyMark, bytBody))
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>-1 not a key file, 0 plain key file, 1 key file exported for our public key.</summary>
    Public Function EncryptStatusOfSaltIVFile(ByVal strPath As String) As Integer
        Try
            Dim bytFile As Byte() = File.ReadAllBytes(strPath)
            ' The plain key file is tested first, so a 38-byte file with the key mark is never
            ' reported as exported.
            If IsKeyFile(bytFile) Then Return 0
            ' Only the mark and at least one following byte are checked here; the RSA blocks are
            ' validated only when imported.
            If StartsWith(bytFile, c_ExportMark) AndAlso bytFile.Length > c_ExportMark.Length Then Return 1
            Return -1
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>The key's password, decrypted with the private key in the container; "" on failure.</summary>
    Public Function ImportPasswordFromEncSaltIVFile(ByVal strPath As String, ByVal strContainerName As String, ByVal intBlockSize As Integer) As String
        Try
            ' The password block starts right after the mark, and its length must equal the RSA
            ' modulus size in bytes given by the caller. A wrong size or wrong container makes
            ' Decrypt or Slice throw, which yields "".
            Return Encoding.UTF8.GetString(DecryptWithContainer(ReadExportBlock(strPath, 0, intBlockSize), strContainerName))
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>Writes the plain key file held in an exported key to strDestPath.</summary>
    Public Function ImportEncSaltIVFile(ByVal strSourcePath As String, ByVal strDestPath As String, ByVal strContainerName As String) As Boolean
        Try
            Dim bytFile As Byte() = File.ReadAllBytes(strSourcePath)
            ' Both RSA ciphertexts are as long as the modulus, so halving the rest of the file
            ' gives one block. For a 2048-bit key the file is 6 + 512 = 518 bytes, giving (518 -
            ' 6) \ 2 = 256, so the key block starts at offset 256.
            Dim intBlockSize As Integer = (bytFile.Length - c_ExportMark.Length) \ 2
            Dim bytKeyFile As Byte() = DecryptWithContainer(ReadExportBlock(strSourcePath, intBlockSize, intBlockSize), strContainerName)
            ' The decrypted bytes must pass the same 38-byte test as a created key file, otherwise
            ' nothing is written.
            If Not IsKeyFile(bytKeyFile) Then Return False
            File.WriteAllBytes(strDestPath, bytKeyFile)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes SaltIVFile and Password encrypted for the partner's RSA public key (XML). Throws on
    ''' failure, since the caller reports success without a result.
    ''' </summary>
    Public Sub ExportEncSaltIVFileWithPswd(ByVal strPath As String, ByVal strXMLPubKey As String)
        ' No catch here: a missing file, a non-key file or an RSA error all reach the caller as
        ' exceptions.
        Dim bytKeyFile As Byte() = File.ReadAllBytes(strSaltIVFile)
        If Not IsKeyFile(bytKeyFile) Then
            Throw New CryptographicException("鍵ファイルではありません: " & strSaltIVFile)
        End If
        ' コンテナ名を付けずに開く(付けると自分の鍵ペアが置き換わる)
        Using rsa As New RSACryptoServiceProvider()
            rsa.FromXmlString(strXMLPubKey)
            ' True selects OAEP padding, which must match DecryptWithContainer. OAEP caps each
            ' plaintext at the modulus size minus 42 bytes, so the 38-byte key file fits even a
            ' 1024-bit key.
            Dim bytPassword As Byte() = rsa.Encrypt(Encoding.UTF8.GetBytes(Trim(strPassword)), True)
            Dim bytKey As Byte() = rsa.Encrypt(bytKeyFile, True)
            ' The layout is mark, password ciphertext, key ciphertext, with both blocks of equal
            ' length as ImportEncSaltIVFile expects.
            File.WriteAllBytes(strPath, Join(c_ExportMark, Join(bytPassword, bytKey)))
        End Using
    End Sub
#End Region

#Region "ファイル暗号化"
    ''' <summary>Key mode uses SaltIVFile and Password; password mode (False) Password only.</summary>
    Public Function EncryptData(ByVal strSourcePath As String, ByVal strDestPath As String, ByVal blnUseKey As Boolean) As Boolean
        Try
            Using fsIn As New FileStream(strSourcePath, FileMode.Open, FileAccess.Read, FileShare.Read)
                Return EncryptStream(fsIn, strDestPath, blnUseKey)
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>False on a wrong password, key or mode; then nothing is written.</summary>
    Public Function DecryptData(ByVal strSourcePath As String, ByVal strDestPath As String, ByVal blnUseKey As Boolean) As Boolean
        Try
            Using fsIn As New FileStream(strSourcePath, FileMode.Open, FileAccess.Read, FileShare.Read)
                ' OpenHeader consumes the whole header, so DecryptStream sees only ciphertext from
                ' the current position.
                Using rij As RijndaelManaged = OpenHeader(fsIn, blnUseKey)
                    ' Returning here, before DecryptStream opens the destination, keeps a mismatch
                    ' from creating any output file.
                    If rij Is Nothing Then Return False
                    Return DecryptStream(fsIn, rij, strDestPath)
                End Using
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>Settings text encrypted in key mode with SaltIVFile and Password.</summary>
    Public Function EncryptConfigData(ByVal strData As String, ByVal strPath As String) As Boolean
        Try
            ' UTF-8 here pairs with the UTF-8 reader in DecryptConfigData.
            Using msIn As New MemoryStream(Encoding.UTF8.GetBytes(strData))
                Return EncryptStream(msIn, strPath, True)
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>The settings text; "" on failure.</summary>
    Public Function DecryptConfigData(ByVal strPath As String) As String
        Try
            Using fsIn As New FileStream(strPath, FileMode.Open, FileAccess.Read, FileShare.Read)
                Using rij As RijndaelManaged = OpenHeader(fsIn, True)
                    If rij Is Nothing Then Return ""
                    ' A padding error from a bad key surfaces while reading and ends in the catch
                    ' as "".
                    Using cs As New CryptoStream(fsIn, rij.CreateDecryptor(), CryptoStreamMode.Read)
                        Using sr As New StreamReader(cs, Encoding.UTF8)
                            Return sr.ReadToEnd()
                        End Using
                    End Using
                End Using
            End Using
        Catch ex As Exception
            Return ""
        End Try
    End Function
#End Region

#Region "内部処理"
    Private Function EncryptStream(ByVal stmIn As Stream, ByVal strDestPath As String, ByVal blnUseKey As Boolean) As Boolean
        Dim bytSalt As Byte() = Nothing
        Dim bytIV As Byte() = Nothing
        If blnUseKey Then
            ' Key mode takes the salt and IV from the key file and writes neither into the output,
            ' so the file can only be opened with the same key file and password.
            If Not LoadSaltIV(bytSalt, bytIV) Then Return False
        Else
            ' Password mode draws a fresh random salt and IV for each file and stores both in the
            ' header for OpenHeader to read back.
            ReDim bytSalt(c_SaltLength - 1)
            ReDim bytIV(c_SaltLength - 1)
            Using rng As New RNGCryptoServiceProvider()
                rng.GetBytes(bytSalt)
                rng.GetBytes(bytIV)
            End Using
        End If
        Dim bytCheck As Byte() = Nothing
        ' Besides the cipher, this fills bytCheck from the same derivation, and the header must
        ' carry it before the ciphertext.
        Using rij As RijndaelManaged = CreateRijndael(bytSalt, bytIV, bytCheck)
            Try
                Using fsOut As New FileStream(strDestPath, FileMode.Create, FileAccess.Write)
                    fsOut.Write(c_DataMark, 0, c_DataMark.Length)
                    If blnUseKey Then
                        fsOut.WriteByte(c_ModeKey)
                    Else
                        fsOut.WriteByte(c_ModePassword)
                        fsOut.Write(bytSalt, 0, bytSalt.Length)
                        fsOut.Write(bytIV, 0, bytIV.Length)
                    End If
                    fsOut.Write(bytCheck, 0, bytCheck.Length)
                    ' Disposing the CryptoStream writes the final padded block, so the output is
                    ' complete only after this Using ends.
                    Using cs As New CryptoStream(fsOut, rij.CreateEncryptor(), CryptoStreamMode.Write)
                        stmIn.CopyTo(cs)
                    End Using
                End Using
                Return True
            Catch ex As Exception
                ' A failed write removes the partial output. Exceptions from LoadSaltIV or
                ' CreateRijndael happen before the file exists and reach the public caller's
                ' catch.
                If File.Exists(strDestPath) Then File.Delete(strDestPath)
                Return False
            End Try
        End Using
    End Function

    Private Function DecryptStream(ByVal stmIn As Stream, ByVal rij As RijndaelManaged, ByVal strDestPath As String) As Boolean
        Try
            ' Most wrong passwords were already rejected by the check value, so errors here mainly
            ' come from damaged ciphertext.
            Using cs As New CryptoStream(stmIn, rij.CreateDecryptor(), CryptoStreamMode.Read)
                Using fsOut As New FileStream(strDestPath, FileMode.Create, FileAccess.Write)
                    cs.CopyTo(fsOut)
                End Using
            End Using
            Return True
        Catch ex As Exception
            ' A partial plaintext file is removed, so failure leaves no destination file.
            If File.Exists(strDestPath) Then File.Delete(strDestPath)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the header of an encrypted file and returns the cipher for the rest of the stream, or
    ''' Nothing when the file is not ours, its mode differs or the password or key does not match.
    ''' </summary>
    Private Function OpenHeader(ByVal stmIn As Stream, ByVal blnUseKey As Boolean) As RijndaelManaged
        ' A file shorter than the mark yields a short array, which StartsWith rejects.
        If Not StartsWith(ReadExactly(stmIn, c_DataMark.Length), c_DataMark) Then Return Nothing
        Dim bytMode As Byte() = ReadExactly(stmIn, 1)
        If bytMode.Length <> 1 Then Return Nothing
        Dim bytSalt As Byte() = Nothing
        Dim bytIV As Byte() = Nothing
        If blnUseKey Then
            ' Encryption is in password mode when the mode byte is 0. A file encrypted that way is
            ' refused in key mode, and a missing key file throws to the caller's catch.
            If bytMode(0) <> c_ModeKey OrElse Not LoadSaltIV(bytSalt, bytIV) Then Return Nothing
        Else
            If bytMode(0) <> c_ModePassword Then Return Nothing
            ' A truncated header leaves the IV shorter than 16 bytes, and assigning it in
            ' CreateRijndael throws.
            bytSalt = ReadExactly(stmIn, c_SaltLength)
            bytIV = ReadExactly(stmIn, c_SaltLength)
        End If
        Dim bytCheck As Byte() = Nothing
        Dim rij As RijndaelManaged = CreateRijndael(bytSalt, bytIV, bytCheck)
        ' Comparing the Base64 strings compares the arrays. A check cut short by a truncated file
        ' never equals the 32-byte value.
        If Convert.ToBase64String(ReadExactly(stmIn, c_CheckLength)) <> Convert.ToBase64String(bytCheck) Then
            ' The caller owns and disposes a returned cipher; on a mismatch nobody would, so it is
            ' released here.
            rij.Dispose()
            Return Nothing
        End If
        Return rij
    End Function

    ''' <summary>Salt and IV from the key file named by SaltIVFile.</summary>
    Private Function LoadSaltIV(ByRef bytSalt As Byte(), ByRef bytIV As Byte()) As Boolean
        ' The salt sits at offset 6 and the IV at offset 22 of the 38-byte file.
        Dim bytKeyFile As Byte() = File.ReadAllBytes(strSaltIVFile)
        If Not IsKeyFile(bytKeyFile) Then Return False
        bytSalt = Slice(bytKeyFile, c_KeyMark.Length, c_SaltLength)
        bytIV = Slice(bytKeyFile, c_KeyMark.Length + c_SaltLength, c_SaltLength)
        Return True
    End Function

    ''' <summary>Key and check value both come from the password and salt.</summary>
    Private Function CreateRijndael(ByVal bytSalt As Byte(), ByVal bytIV As Byte(), ByRef bytCheck As Byte()) As RijndaelManaged
        ' PBKDF2 with 1000 iterations over the trimmed password. Successive GetBytes calls
        ' continue one output stream, so bytes 0–31 form the key and bytes 32–63 the check.
        ' Reordering these calls would make existing files unreadable.
        Using kdf As New Rfc2898DeriveBytes(Trim(strPassword), bytSalt, 1000)
            Dim rij As New RijndaelManaged()
            rij.KeySize = 256
            rij.BlockSize = 128
            rij.Key = kdf.GetBytes(32)
            rij.IV = bytIV
            bytCheck = kdf.GetBytes(c_CheckLength)
            Return rij
        End Using
    End Function

    Private Shared Function DecryptWithContainer(ByVal bytData As Byte(), ByVal strContainerName As String) As Byte()
        ' The container name selects a stored key pair whose private half decrypts data exported
        ' for its public key.
        Dim cspParams As New CspParameters()
        cspParams.KeyContainerName = strContainerName
        Using rsa As New RSACryptoServiceProvider(cspParams)
            Return rsa.Decrypt(bytData, True)
        End Using
    End Function

    Private Shared Function ReadExportBlock(ByVal strPath As String, ByVal intOffset As Integer, ByVal intBlockSize As Integer) As Byte()
        Dim bytFile As Byte() = File.ReadAllBytes(strPath)
        If Not StartsWith(bytFile, c_ExportMark) Then Throw New CryptographicException("エクスポートされた鍵ではありません")
        ' Slice throws when the requested block runs past the end, so a wrong block size fails
        ' instead of returning short data.
        Return Slice(bytFile, c_ExportMark.Length + intOffset, intBlockSize)
    End Function

    Private Shared Function IsKeyFile(ByVal bytFile As Byte()) As Boolean
        ' Both the exact length of 38 and the mark are required, so longer or shorter data never
        ' counts as a key file.
        Return bytFile.Length = c_KeyMark.Length + 2 * c_SaltLength AndAlso StartsWith(bytFile, c_KeyMark)
    End Function

    Private Shared Function StartsWith(ByVal bytData As Byte(), ByVal bytMark As Byte()) As Boolean
        If bytData.Length < bytMark.Length Then Return False
        For i As Integer = 0 To bytMark.Length - 1
            If bytData(i) <> bytMark(i) Then Return False
        Next
        Return True
    End Function

    Private Shared Function ReadExactly(ByVal stmIn As Stream, ByVal intCount As Integer) As Byte()
        ' A count of 0 gives an empty array, and the loop is skipped.
        Dim bytData(intCount - 1) As Byte
        Dim intRead As Integer = 0
        Do While intRead < intCount
            Dim n As Integer = stmIn.Read(bytData, intRead, intCount - intRead)
            If n = 0 Then Exit Do
            intRead += n
        Loop
        ' On a short stream the array is trimmed to what was read. Callers detect this through a
        ' length test or a failed comparison rather than an exception.
        If intRead < intCount Then ReDim Preserve bytData(intRead - 1)
        Return bytData
    End Function

    Private Shared Function Slice(ByVal bytData As Byte(), ByVal intOffset As Integer, ByVal intCount As Integer) As Byte()
        ' This guards every fixed-offset read of key and export files against data that is too
        ' short.
        If intOffset + intCount > bytData.Length Then Throw New CryptographicException("データが短すぎます")
        Dim bytPart(intCount - 1) As Byte
        Array.Copy(bytData, intOffset, bytPart, 0, intCount)
        Return bytPart
    End Function

    Private Shared Function Join(ByVal bytFirst As Byte(), ByVal bytSecond As Byte()) As Byte()
        ' The result holds bytFirst followed by bytSecond, which is how every mark is put before
        ' its body.
        Dim bytAll(bytFirst.Length + bytSecond.Length - 1) As Byte
        Array.Copy(bytFirst, bytAll, bytFirst.Length)
        Array.Copy(bytSecond, 0, bytAll, bytFirst.Length, bytSecond.Length)
        Return bytAll
    End Function
#End Region

End Class
