' Moves one team holiday record between the data layer and the editor controls. RefreshControls
' asks LoadScreenData to fetch the row into the SCREENDATA module. It then fills the controls and
' the location list with event suppression raised, and clears IsDirty. Main_Save and Delete send
' the controls' values or the record key back through the data layer and show the user any error.
' Because SCREENDATA is a module, its cached items are shared by every editor instance in the
' process.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers.DoWork
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings

Imports TELRAREL.Common
Imports TELRAREL.Common.Extensions
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.DAL.Framework


Namespace TeamHoliday.Editor

  Public Class DataBinder

    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Cleared after every refresh and successful save, so loaded or saved values count as
    ''' unchanged.
    ''' </summary>
    Property IsDirty As Boolean = False

#Region " Construction "

    Public Sub New(ByVal configuration As Configuration)
      _cfg = configuration
      IsDirty = False
    End Sub

#End Region

    ''' <summary>
    ''' Throws ScreenDataException when the fetch fails or does not return a single row. With no key
    ''' it clears CacheItem, so a new record never shows a previous record's row.
    ''' </summary>
    Private Sub LoadScreenData()

      With _cfg.Fields

        If .TeamHolidayID IsNot Nothing Then
          Dim _ci As CacheItem = RENNONOR.DataLayer.TeamHoliday.Get(.TeamHolidayID)
          If Not _ci.Success Then Throw New ScreenDataException(_ci)
          If Not _ci.IsSingleRow Then Throw New ScreenDataException(_ci, True)
          SCREENDATA.CacheItem = _ci
        Else
          SCREENDATA.CacheItem = Nothing
        End If

      End With

    End Sub

    Public Sub RefreshControls()

      With _cfg.Fields

        ' Raised so that filling controls here does not run the change handlers the Controller
        ' attached; it is lowered again on both normal exits.
        WFSV.IsSuppressEvents = True

        ' Only the first load resets the controls and takes the key from the spawn parameters.
        ' Later refreshes keep the current key, so after Main_Save stores a new key, the next
        ' refresh loads the saved row.
        If Not _cfg.IsInitialised Then

          .TeamHolidayID = Nothing

          .HolidayDateDatePicker.Value = Nothing
          .HolidayNameTextBox.Value = Nothing
          .LocationIDComboBox.SelectedValue = Nothing

          .TeamHolidayID = _cfg.SpawnParameters.TeamHolidayID
        End If

        LoadScreenData()

        ' Leaves before any control is filled, but still lowers the suppression flag.
        If _cfg.IsAbortAndClose Then
          WFSV.IsSuppressEvents = False
          Exit Sub
        End If

        If .TeamHolidayID IsNot Nothing Then
          .HolidayDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(TELRAREL.Common.DAL.Silos.TeamHoliday.Fields.HOLIDAYDATE)
        End If
        If .TeamHolidayID IsNot Nothing Then
          .HolidayNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.TeamHoliday.Fields.HOLIDAYNAME)
        End If
        ' Passes True when adding a new record and False when editing one.
        SCREENDATA.LocationIDComboBox_CACHEITEM = RENNONOR.DataLayer.Location.Get(.TeamHolidayID Is Nothing)
        If Not SCREENDATA.LocationIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.LocationIDComboBox_CACHEITEM)
        .LocationIDComboBox.Initialize(SCREENDATA.LocationIDComboBox_CACHEITEM.Data, TELRAREL.Common.DAL.Silos.Location.Fields.LOCATIONID, TELRAREL.Common.DAL.Silos.Location.Fields.LOCATIONNAME)

        If .TeamHolidayID IsNot Nothing Then
          .LocationIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TeamHoliday.Fields.LOCATIONID)
        End If

        ' Preselects the caller's location only for a new record on the first load. For example,
        ' spawning with LocationID 3 and no TeamHolidayID starts the combo at 3, and later
        ' refreshes do not override the user's choice.
        If .TeamHolidayID Is Nothing AndAlso Not _cfg.IsInitialised Then
          .LocationIDComboBox.SelectedValue = _cfg.SpawnParameters.LocationID
        End If


        WFSV.IsSuppressEvents = False

        IsDirty = False

      End With

    End Sub

    Public Sub SetControlInitialValues()

      With _cfg.Fields

        .HolidayDateDatePicker.InitialValue = .HolidayDateDatePicker.Value
      End With

    End Sub

    Public Function Main_PreSave() As Boolean

      With _cfg.Fields

        Dim _errors As New List(Of String)

        If _errors.Count > 0 Then
          MessageBoxHelper.ShowOK(String.Join(vbCrLf, _errors))
        End If
        Return _errors.Count = 0
      End With

    End Function

    Public Function Main_Save() As Boolean

      With _cfg.Fields

        ' A Nothing key is passed through unchanged when the record has not been saved yet.
        Dim _pr As ProcResult = RENNONOR.DataLayer.TeamHoliday.Save(.HolidayDateDatePicker.Value, CStr(.HolidayNameTextBox.Value), .LocationIDComboBox.SelectedValue, .TeamHolidayID)
        If _pr.Success Then
          ' Keeping the returned key means later saves, deletes and refreshes address this row.
          .TeamHolidayID = _pr.ReturnValue
          IsDirty = False
        Else
          ' Only failures that are not validation failures are logged, but every failure is shown
          ' to the user.
          If _pr.IsNotValidation Then
            MainForm.LogScreenProcResultError(_pr)
          End If
          MessageBoxHelper.ShowOK(_pr.UserErrorMessage())
        End If

        ' Copied whether or not the save succeeded.
        _cfg.HasRowVersionValidation = _pr.HasRowVersionValidation

        Return _pr.Success
      End With

    End Function

    Public Function Delete() As Boolean

      With _cfg.Fields

        Dim _pr As ProcResult = RENNONOR.DataLayer.TeamHoliday.Delete(.TeamHolidayID)
        If _pr.Success Then
          ' Assigning to the function name sets the return value.
          Delete = True
        Else
          If _pr.IsNotValidation Then
            MainForm.LogScreenProcResultError(_pr)
          End If
          MessageBoxHelper.ShowOK(_pr.UserErrorMessage())
          Delete = False
        End If

      End With

    End Function

  End Class

End Namespace
