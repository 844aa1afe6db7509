Option Explicit On 

Imports System.Security.Cryptography

''' <summary>
''' Shared helpers around named CSP key containers. Every failure path returns an empty string, so
''' callers must treat "" as failure.
''' </summary>
Public Class clsRSAKey

    ''' <summary>
    ''' Constructing RSACryptoServiceProvider with a container name loads the key already stored
    ''' under that name, or creates and stores a new pair when none exists, so repeated calls return
    ''' the same key.
    ''' </summary>
    Public Shared Function GenKey_SaveInContainer(ByVal ContainerName As String) As String
        Try
            'Create a new CspParameters object to specify a key container.
            Dim cspParams As New CspParameters()
            cspParams.KeyContainerName = ContainerName
            MsgBox(ContainerName & "コンテナを作成")

            'Create a new RSA key and save it in the container.
            ' Disposing keeps the stored pair: the provider persists a named container's key.
            Using rsaKey As New RSACryptoServiceProvider(cspParams)

                ' True includes the private parameters in the XML.
                GenKey_SaveInContainer = rsaKey.ToXmlString(True)
            End Using

        Catch e As Exception
            MsgBox(e.Message, MsgBoxStyle.Critical, "公開鍵コンテナ情報生成保存エラー")
            GenKey_SaveInContainer = ""
        End Try
    End Function

    Public Shared Function GetKeyFromContainer(ByVal ContainerName As String) As String
        Try
            'Create a new CspParameters object to specify a key container.
            Dim cspParams As New CspParameters()
            cspParams.KeyContainerName = ContainerName

            'Create a new RSA key and save it in the container.
            Using rsaKey As New RSACryptoServiceProvider(cspParams)

                GetKeyFromContainer = rsaKey.ToXmlString(True)
            End Using


        Catch e As Exception
            MsgBox(e.Message, MsgBoxStyle.Critical, "公開鍵コンテナ公開鍵秘密鍵取得エラー")
            GetKeyFromContainer = ""

        End Try
    End Function

    ''' <summary>
    ''' Unlike the other helpers this shows no message; any failure comes back silently as "".
    ''' </summary>
    Public Shared Function GetRSAPublicKeyFromContainer(ByVal ContainerName As String) As String
        Try
            'Create a new CspParameters object to specify a key container.
            Dim cspParams As New CspParameters()
            cspParams.KeyContainerName = ContainerName

            'Create a new RSA key and save it in the container.
            Using rsaKey As New RSACryptoServiceProvider(cspParams)

                ' False exports only the modulus and exponent.
                Return rsaKey.ToXmlString(False)
            End Using

        Catch e As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Setting PersistKeyInCsp to False before Clear is what removes the container; Clear alone
    ''' would leave the key stored.
    ''' </summary>
    Public Shared Sub DeleteKeyFromContainer(ByVal ContainerName As String)

        Dim cspParams As New CspParameters()
        Try
            'Create a new CspParameters object to specify a key container.
            cspParams.KeyContainerName = ContainerName

            'Create a new RSA key and save it in the container.
            Dim rsaKey As New RSACryptoServiceProvider(cspParams)

            'Delete the key entry in the container.
            rsaKey.PersistKeyInCsp = False

            'Call Clear to release resources and update the key container
            'properties.
            rsaKey.Clear()
            MsgBox("公開鍵'" & ContainerName & "'を削除しました。")

        Catch e As Exception
            MsgBox(e.Message, MsgBoxStyle.Critical)

        End Try
    End Sub

    ''' <summary>
    ''' The returned public key comes from the XML passed in, loaded into a provider bound to no
    ''' container: FromXmlString on a provider opened with the container name would replace the key
    ''' pair stored under that name.
    ''' </summary>
    Public Shared Function GetRSAPublicKey(ByVal ContainerName As String, ByVal strXMLKeyInfo As String) As String

        Try
            Using rsaKey As New RSACryptoServiceProvider()

                rsaKey.FromXmlString(strXMLKeyInfo)
                MsgBox(rsaKey.ToXmlString(False))
                Return rsaKey.ToXmlString(False)
            End Using

        Catch e As Exception
            MsgBox(e.Message, MsgBoxStyle.Critical)
            Return ""

        End Try
    End Function

    Public Shared Function GenRSAKey(ByVal strContainerName As String) As String

        Try
            Dim csp As New CspParameters()

            csp.KeyContainerName = strContainerName
            MsgBox(strContainerName & "コンテナを作成")
            Using rsa As New RSACryptoServiceProvider(csp)

                Return rsa.ToXmlString(True)
            End Using

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "公開鍵生成エラー")
            Return ""
        End Try

    End Function
End Class
