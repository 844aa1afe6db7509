' Runs a self-test of SHA-1 hashing and RSA signing. CompairHash hashes two fixed 16-byte blocks,
' shows each hash as hex in a message box, and compares the two hashes byte by byte. It then signs
' the second hash through GetSignedHashValue and checks that signature against the first hash
' through VerifySignature. Both signing helpers open the RSA key container named by
' strContainerName, so they work with the same key pair. Both also swallow exceptions, so any
' failure becomes Nothing or False.
Imports System.Security.Cryptography
Imports System.Text

Partial Public Class frmConfig
    Inherits System.Windows.Forms.Form

    Private Function CompairHash() As Boolean
        Dim bytInputText(15) As Byte
        bytInputText(0) = 1
        bytInputText(1) = 2
        bytInputText(2) = 3
        bytInputText(3) = 4
        bytInputText(4) = 5
        bytInputText(5) = 6
        bytInputText(6) = 7
        bytInputText(7) = 8
        bytInputText(8) = 9
        bytInputText(9) = 10
        bytInputText(10) = 11
        bytInputText(11) = 12
        bytInputText(12) = 13
        bytInputText(13) = 14
        bytInputText(14) = 15
        bytInputText(15) = 15

        Dim SHAHashGenerator As New SHA1CryptoServiceProvider
        Dim bytHash1 As Byte() = SHAHashGenerator.ComputeHash(bytInputText)
        MsgBox(ByteArrayToString(bytHash1))

        ' ReDim allocates a new array for the second block; the two blocks differ only in the
        ' last byte (15 versus 16).
        ReDim bytInputText(15)
        bytInputText(0) = 1
        bytInputText(1) = 2
        bytInputText(2) = 3
        bytInputText(3) = 4
        bytInputText(4) = 5
        bytInputText(5) = 6
        bytInputText(6) = 7
        bytInputText(7) = 8
        bytInputText(8) = 9
        bytInputText(9) = 10
        bytInputText(10) = 11
        bytInputText(11) = 12
        bytInputText(12) = 13
        bytInputText(13) = 14
        bytInputText(14) = 15
        bytInputText(15) = 16

        Dim isSame As Boolean = False
        Dim SHAHashGenerator2 As New SHA1CryptoServiceProvider
        Dim bytHash2 As Byte() = SHAHashGenerator2.ComputeHash(bytInputText)
        MsgBox(ByteArrayToString(bytHash2))

        'check to see the hash strings are the same
        If bytHash2.Length = bytHash1.Length Then
            Dim loopCounter As Integer = 0
            ' Stops at the first differing byte; for 20-byte SHA-1 hashes, a mismatch at index 3
            ' leaves loopCounter at 3, so only a full match reaches 20.
            While loopCounter < bytHash2.Length AndAlso bytHash2(loopCounter) = bytHash1(loopCounter)
                loopCounter += 1
            End While

            If loopCounter = bytHash2.Length Then
                isSame = True
            End If
        End If

        Dim signedHashValue As Byte() = GetSignedHashValue(bytHash2)

        ' The result is True only if the signature check passes and the hashes matched; a Nothing
        ' signature from a failed signing ends in VerifySignature's catch and gives False.
        If VerifySignature(bytHash1, signedHashValue) Then
            Return isSame
        Else
            Return False
        End If
    End Function
    Private Function ByteArrayToString(ByVal arrInput() As Byte) As String
        Dim sb As New System.Text.StringBuilder(arrInput.Length)
        For i As Integer = 0 To arrInput.Length - 1
            ' X2 writes each byte as two uppercase hex digits, so a 20-byte SHA-1 hash becomes 40
            ' characters.
            sb.Append(arrInput(i).ToString("X2"))
        Next
        Return sb.ToString()
    End Function
    Private Function GetSignedHashValue(ByVal bytHashValue As Byte()) As Byte()
        Try
            Dim csp As New CspParameters
            csp.KeyContainerName = strContainerName
            ' Opening the named container reuses the key pair stored there, or creates one if none
            ' exists, so signing and verification share a key.
            Dim signer As New RSACryptoServiceProvider(csp)
            Dim formatter As New RSAPKCS1SignatureFormatter(signer)

            formatter.SetHashAlgorithm("SHA1")

            Dim signedHashValue As Byte() = formatter.CreateSignature(bytHashValue)
            MsgBox(ByteArrayToString(signedHashValue))
            Return signedHashValue
        Catch ex As Exception
        End Try
        Return Nothing
    End Function
    Private Function VerifySignature(ByVal bytHashValue As Byte(), ByVal bytSignedHashValue As Byte()) As Boolean
        Try
            Dim csp As New CspParameters
            csp.KeyContainerName = strContainerName
            Dim signer As New RSACryptoServiceProvider(csp)
            Dim deformatter As New RSAPKCS1SignatureDeformatter(signer)

            ' Must name the same algorithm as the formatter, or a signature made over a SHA-1 hash
            ' will not verify.
            deformatter.SetHashAlgorithm("SHA1")

            If deformatter.VerifySignature(bytHashValue, bytSignedHashValue) Then
                MsgBox("The signature is valid.")
                Return True
            Else
                MsgBox("The signture is not valid.")
                Return False
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function
End Class
