Imports RalnoRo.WinForms.Interfaces

Namespace Login_Instance.Editor
''' <summary>
''' Carries the user name into Configuration.Initialise; DataBinder.RefreshControls then puts it in
''' the user name box.
''' </summary>
Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _UserName As String = Nothing
    ''' <summary>
    ''' The user name to offer, e.g. the last one signed in with.
    ''' </summary>
    Public Property UserName As String
        Get
            Return _UserName
        End Get
        Set
            _UserName = Value
            ' Only a non-null value sets HasSpawnCallValue, and setting Nothing later leaves it
            ' True. An empty string still counts as a value.
            If Value IsNot Nothing Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

End Class
End Namespace
