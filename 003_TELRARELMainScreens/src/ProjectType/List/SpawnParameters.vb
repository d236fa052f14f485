' Carries the values a spawn call passes in, through the ISpawnParameters contract. Setting
' FilterExtensionTypeID to a value also raises both HasSpawnCallValue and
' HasVisibleFilterSpawnCallValue, so a receiver can tell that a visible filter value was supplied.
Namespace ProjectType.List
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    Public Sub New()

    End Sub

    Private _HasSpawnCallValue As Boolean = False
    Public Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Set(value As Boolean)
            _HasSpawnCallValue = value
        End Set
        Get
            Return _HasSpawnCallValue
        End Get
    End Property

    Private _HasVisibleFilterSpawnCallValue As Boolean = False
    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
        Set(value As Boolean)
            _HasVisibleFilterSpawnCallValue = value
        End Set
        Get
            Return _HasVisibleFilterSpawnCallValue
        End Get
    End Property

    Private _FilterExtensionTypeID As Integer? = Nothing
    Public Property FilterExtensionTypeID As Integer?
        Set(value As Integer?)
            _FilterExtensionTypeID = value
            ' Assigning Nothing leaves both flags as they were, so once raised they stay True
            ' until set to False directly.
            If value.HasValue Then HasSpawnCallValue = True
            If value.HasValue Then HasVisibleFilterSpawnCallValue = True
        End Set
        Get
            Return _FilterExtensionTypeID
        End Get
    End Property
End Class
End Namespace
