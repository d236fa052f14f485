' Carries the values a caller passes when opening the editor: a record key to edit and a location
' to preselect for a new record. Setting either to a non-null value raises HasSpawnCallValue.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Interfaces


Namespace TeamHoliday.Editor

  Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _LocationID As Integer? = Nothing
    Property LocationID As Integer?
      Get
        Return _LocationID
      End Get
      Set(ByVal value As Integer?)
        _LocationID = value

        ' Setting a value back to Nothing leaves the flag raised, so it records that any value was
        ' ever supplied.
        If value IsNot Nothing Then
          HasSpawnCallValue = True
        End If

      End Set
    End Property

    Private _TeamHolidayID As Integer? = Nothing
    Property TeamHolidayID As Integer?
      Get
        Return _TeamHolidayID
      End Get
      Set(ByVal value As Integer?)
        _TeamHolidayID = value

        If value IsNot Nothing Then
          HasSpawnCallValue = True
        End If

      End Set
    End Property


  End Class


End Namespace
