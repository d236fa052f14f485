' Stand-in for the GoogleAuthenticator package (namespace Google.Authenticator), which no registry
' serves. It has only what TELRAREL calls: TwoFactorAuthenticator.GenerateSetupCode and
' ValidateTwoFactorPIN, handing the time-based codes on to Otp.NET and the QR code on to QRCoder.
Imports System.Text
Imports OtpNet
Imports QRCoder

Namespace Google.Authenticator

    ''' <summary>
    ''' What an authenticator app needs to add an account: the key to type in by hand and the same
    ''' account as a PNG QR code in a data URI.
    ''' </summary>
    Public Class SetupCode
        Public Property Account As String
        Public Property ManualEntryKey As String
        Public Property QrCodeSetupImageUrl As String
    End Class

    ''' <summary>
    ''' Six-digit time-based codes (RFC 6238, 30-second steps, SHA-1), as authenticator apps show them.
    ''' </summary>
    Public Class TwoFactorAuthenticator

        ''' <summary>
        ''' Codes from this many 30-second steps either side of now are still accepted, to allow for
        ''' clock drift between the phone and this machine.
        ''' </summary>
        Private Const DriftSteps As Integer = 2

        ''' <summary>
        ''' Builds the setup key and QR code for an account. secretIsBase32 False means the secret is
        ''' plain text, whose UTF-8 bytes are the key.
        ''' </summary>
        Public Function GenerateSetupCode(issuer As String, accountTitleNoSpaces As String, accountSecretKey As String, secretIsBase32 As Boolean, Optional qrPixelsPerModule As Integer = 3) As SetupCode
            If accountTitleNoSpaces Is Nothing Then Throw New ArgumentNullException(NameOf(accountTitleNoSpaces))
            accountTitleNoSpaces = accountTitleNoSpaces.Replace(" ", "")
            Dim manualEntryKey As String = Base32Encoding.ToString(KeyBytes(accountSecretKey, secretIsBase32)).TrimEnd("="c)
            Dim provisionUrl As String
            If String.IsNullOrWhiteSpace(issuer) Then
                provisionUrl = $"otpauth://totp/{Uri.EscapeDataString(accountTitleNoSpaces)}?secret={manualEntryKey}"
            Else
                provisionUrl = $"otpauth://totp/{Uri.EscapeDataString(issuer)}:{Uri.EscapeDataString(accountTitleNoSpaces)}?secret={manualEntryKey}&issuer={Uri.EscapeDataString(issuer)}"
            End If
            Dim png As Byte()
            Using generator As New QRCodeGenerator()
                Using data As QRCodeData = generator.CreateQrCode(provisionUrl, QRCodeGenerator.ECCLevel.Q)
                    png = New PngByteQRCode(data).GetGraphic(qrPixelsPerModule)
                End Using
            End Using
            Return New SetupCode With {
                .Account = accountTitleNoSpaces,
                .ManualEntryKey = manualEntryKey,
                .QrCodeSetupImageUrl = "data:image/png;base64," & Convert.ToBase64String(png)
            }
        End Function

        ''' <summary>
        ''' True when the code is the account's current code, or one within the allowed drift.
        ''' </summary>
        Public Function ValidateTwoFactorPIN(accountSecretKey As String, twoFactorCodeFromClient As String, Optional secretIsBase32 As Boolean = False) As Boolean
            If String.IsNullOrWhiteSpace(twoFactorCodeFromClient) Then Return False
            Dim totp As New Totp(KeyBytes(accountSecretKey, secretIsBase32))
            Dim matchedStep As Long
            Return totp.VerifyTotp(twoFactorCodeFromClient.Trim(), matchedStep, New VerificationWindow(DriftSteps, DriftSteps))
        End Function

        ''' <summary>
        ''' The code an authenticator app shows for this account now.
        ''' </summary>
        Public Function GetCurrentPIN(accountSecretKey As String, Optional secretIsBase32 As Boolean = False) As String
            Return New Totp(KeyBytes(accountSecretKey, secretIsBase32)).ComputeTotp()
        End Function

        Private Shared Function KeyBytes(secret As String, secretIsBase32 As Boolean) As Byte()
            If String.IsNullOrEmpty(secret) Then Throw New ArgumentNullException(NameOf(secret))
            Return If(secretIsBase32, Base32Encoding.ToBytes(secret), Encoding.UTF8.GetBytes(secret))
        End Function

    End Class

End Namespace
