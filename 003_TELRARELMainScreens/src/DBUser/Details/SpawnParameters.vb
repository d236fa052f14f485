' Carries the values passed when the user details screen is opened; giving DBUserID a value marks
' the parameters as holding a spawn call value.
Imports RalnoRo.WinForms.Interfaces
Imports TELRAREL.Common.BO
Imports TELRAREL.Common.DAL.Framework

Namespace DBUser.Details
    Public Class SpawnParameters
        Implements ISpawnParameters

#Region " ISPAWN OBJECT "

        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

#End Region

        Private _DBUserID As Integer? = Nothing

        Public Property DBUserID As Integer?
            Get
                Return Me._DBUserID
            End Get
            Set(value As Integer?)
                Me._DBUserID = value
                ' Assigning Nothing stores it but leaves HasSpawnCallValue as it was, so once True
                ' the flag stays True.
                If value IsNot Nothing Then Me.HasSpawnCallValue = True
            End Set
        End Property

    End Class
End Namespace
