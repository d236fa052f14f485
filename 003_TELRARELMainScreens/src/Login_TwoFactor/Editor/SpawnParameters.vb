Imports RalnoRo.WinForms.Interfaces

Namespace Login_TwoFactor.Editor
Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _DBUserID As Integer? = Nothing
    Public Property DBUserID As Integer?
        Get
            Return _DBUserID
        End Get
        Set
            _DBUserID = Value
            If Value.HasValue Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' The way offered first: the user's default two-factor type.
    ''' </summary>
    Public Property TwoFactorTypeID As Integer? = Nothing

    ''' <summary>
    ''' Where an emailed access code goes, shown as e.g. "j*****@example.com".
    ''' </summary>
    Public Property MaskedEmailAddress As String = Nothing

    ''' <summary>
    ''' False until the authenticator app's setup email has gone to the user.
    ''' </summary>
    Public Property IsTwoFactorAuthenticatorEmailSent As Boolean = False

End Class
End Namespace
