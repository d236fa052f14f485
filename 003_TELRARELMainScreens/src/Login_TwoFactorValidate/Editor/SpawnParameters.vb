Imports RalnoRo.WinForms.Interfaces

Namespace Login_TwoFactorValidate.Editor
Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    ''' <summary>
    ''' The sign-in is sent again with the access code, so it needs the user name and password.
    ''' </summary>
    Private _UserName As String = Nothing
    Public Property UserName As String
        Get
            Return _UserName
        End Get
        Set
            _UserName = Value
            If Value IsNot Nothing Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

    Public Property Password As String = Nothing

    ''' <summary>
    ''' 1 an emailed access code, 2 the authenticator app.
    ''' </summary>
    Public Property TwoFactorTypeID As Integer? = Nothing

    Public Property MaskedEmailAddress As String = Nothing

End Class
End Namespace
