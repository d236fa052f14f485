' Stores and reads database credentials for each application and server in a single XML file, with
' the username and password encrypted through Windows DPAPI for the current user. SaveCredentials
' loads or creates the file, replaces any credential element with the same id, and writes the file
' back. GetCredentials finds the element by that id and decrypts both attributes. Both methods
' build the id the same way, from appNameSpace and serverName uppercased, so lookups ignore letter
' case in those two inputs. Because the current-user scope is used, values can be decrypted only
' under the Windows account that saved them.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Structures

Namespace Helpers

    Public Module EncryptionHelper

#Region "Constants"

        Private Const ATTRIBUTE_ID As String = "id"
        Private Const ATTRIBUTE_USERNAME As String = "username"
        Private Const ATTRIBUTE_PASSWORD As String = "password"

#End Region

        ''' <summary>
        ''' Fixed location shared by saving and reading. The save path creates its directory when
        ''' needed.
        ''' </summary>
        Private ReadOnly CREDENTIAL_FILE_NAME_AND_PATH As String = "C:\RalnoRo\RalnoRoEncrypted.xml"

        Public Function SaveCredentials(appNameSpace As String, serverName As String, username As String, password As String) As JobHelperResult
            Try
                Dim doc As New Xml.XmlDocument
                If Not IO.Directory.Exists(CREDENTIAL_FILE_NAME_AND_PATH) Then
                    IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(CREDENTIAL_FILE_NAME_AND_PATH))
                End If

                Dim credentialsElement As Xml.XmlElement
                ' An existing file keeps its other entries, and new entries go under its root
                ' element whatever that element is named.
                If IO.File.Exists(CREDENTIAL_FILE_NAME_AND_PATH) Then
                    doc.Load(CREDENTIAL_FILE_NAME_AND_PATH)
                    credentialsElement = doc.DocumentElement
                Else
                    credentialsElement = doc.CreateElement("Credentials")
                    doc.AppendChild(credentialsElement)
                End If

                ' For example, appNameSpace "app" with serverName "srv01" gives the id
                ' "APP_SRV01_dbusername".
                Dim lookupID = $"{appNameSpace.ToUpper}_{serverName.ToUpper}_dbusername"
                Dim existingNodes = doc.SelectNodes($"//credential[@id='{lookupID}']")
                ' Every match is removed, not just the first, so a successful save leaves one
                ' element with this id. RemoveChild throws for a match that is not a direct child
                ' of the root, and that error is reported through the catch.
                For Each n As Xml.XmlNode In existingNodes
                    credentialsElement.RemoveChild(n)
                Next

                Dim credentialElement = doc.CreateElement("credential")
                credentialElement.SetAttribute(ATTRIBUTE_ID, lookupID)
                credentialElement.SetAttribute(ATTRIBUTE_USERNAME, Encrypt(username))
                credentialElement.SetAttribute(ATTRIBUTE_PASSWORD, Encrypt(password))
                credentialsElement.AppendChild(credentialElement)

                doc.Save(CREDENTIAL_FILE_NAME_AND_PATH)

            Catch ex As Exception
                ' Any failure, such as file access or encryption, returns an error result instead
                ' of throwing. The file is written only if every earlier step succeeded.
                Return New JobHelperResult(ex, "An error occurred while storing the credentials", Nothing)
            End Try
            ' Success result, with every argument empty or false.
            Return New JobHelperResult(Nothing, Nothing, False, Nothing, Nothing)
        End Function

        ''' <summary>
        ''' Loading is not inside a try, so a missing or unreadable file throws to the caller. When
        ''' no element matches, the ?. chains pass Nothing to Decrypt, so the caller gets an object
        ''' whose user name and password are both Nothing, not Nothing itself.
        ''' </summary>
        Public Function GetCredentials(appNameSpace As String, serverName As String) As AppDBCredentials
            Dim doc As New Xml.XmlDocument
            doc.Load(CREDENTIAL_FILE_NAME_AND_PATH)
            Dim credentialNode = doc.SelectSingleNode($"//credential[@id='{appNameSpace.ToUpper}_{serverName.ToUpper}_dbusername']")

            Dim credentials As New AppDBCredentials With {
                .UserName = Decrypt(credentialNode?.Attributes(ATTRIBUTE_USERNAME)?.Value),
                .Password = Decrypt(credentialNode?.Attributes(ATTRIBUTE_PASSWORD)?.Value)
            }

            Return credentials
        End Function

        Private Function Encrypt(ByVal value As String) As String
            ' Protect uses no extra entropy, so Decrypt must also pass Nothing. The protected
            ' bytes are Base64-encoded so they fit in an XML attribute.
            Return Convert.ToBase64String(System.Security.Cryptography.ProtectedData.Protect(Text.Encoding.UTF8.GetBytes(value), Nothing, System.Security.Cryptography.DataProtectionScope.CurrentUser))
        End Function

        Private Function Decrypt(protectedPasswordBytesBase64 As String) As String
            ' A missing credential or attribute arrives as Nothing and is returned unchanged
            ' instead of being decoded.
            If protectedPasswordBytesBase64 Is Nothing Then
                Return Nothing
            End If
            Dim protectedPasswordBytes As Byte() = Convert.FromBase64String(protectedPasswordBytesBase64)
            Dim clearBytes As Byte() = System.Security.Cryptography.ProtectedData.Unprotect(protectedPasswordBytes, Nothing, System.Security.Cryptography.DataProtectionScope.CurrentUser)
            Return Text.Encoding.UTF8.GetString(clearBytes)
        End Function
    End Module
End Namespace
