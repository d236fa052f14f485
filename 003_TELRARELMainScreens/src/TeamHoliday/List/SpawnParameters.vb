Namespace TeamHoliday.List

  ''' <summary>
  ''' Values the calling screen passes in. Setting any of them raises HasSpawnCallValue, which
  ''' tells the screen it was opened for a given record.
  ''' </summary>
  Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

#Region "Properties from calling screen"

    Private _HolidayYear As Integer?
    Public Property HolidayYear As Integer?
      Get
        Return _HolidayYear
      End Get
      Set(value As Integer?)
        _HolidayYear = value
        If value.HasValue Then HasSpawnCallValue = True
      End Set
    End Property

    Private _LocationID As Integer?
    Public Property LocationID As Integer?
      Get
        Return _LocationID
      End Get
      Set(value As Integer?)
        _LocationID = value
        If value.HasValue Then HasSpawnCallValue = True
      End Set
    End Property

#End Region

  End Class

End Namespace
