Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Settings
Imports WFSC = RalnoRo.WinForms.Security

Namespace CCHTaxReturnImportLog.Details
  ''' <summary>
  ''' Loads the export log grid, the event log grid and the filter panel combo of the CCH tax return
  ''' import screen.
  ''' </summary>
  Public Class DataBinder

#Region "Private Members"
    ''' <summary>
    ''' All loads read the filter controls through _cfg.Fields and report failures through _cfg's
    ''' abort methods.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
#End Region

#Region "Properties"
    ''' <summary>
    ''' Configuration.Refresh reloads the filters while this is True, and clears it on a
    ''' non-validation abort.
    ''' </summary>
    Public Property IsDirty As Boolean = False
#End Region

#Region "Constructor"
    Public Sub New(configuration As Configuration)
      _cfg = configuration
    End Sub
#End Region

#Region "Grids"
    ''' <summary>
    ''' The import log rows for the filters; the list is read-only.
    ''' </summary>
    Public Sub Refresh_Grid()
      With _cfg.Fields
        Try
          ' The first argument is Nothing. Search text, the two dates, the selected status and the
          ' suppressed flag are passed as the filter controls hold them, with CStr turning an
          ' empty search value into Nothing.
          Grid_DATA.CacheItem = RENNONOR.DataLayer.CCHTaxReturnImportLog.Get(Nothing,
                                                                            CStr(.DBSearchTextFilterTextBox.Value),
                                                                            .DateFromFilterDatePicker.Value,
                                                                            .DateToFilterDatePicker.Value,
                                                                            .CCHImportStatusIDFilterComboBox.SelectedValue,
                                                                            .IsSuppressedFilterCheckBox.IsChecked)
          ' A failed fetch becomes a ScreenDataException, so the catch below passes the data
          ' layer's parameter text and user message to the abort.
          If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)
          RefreshGrid(.Grid, Grid_DATA.CacheItem.Data, Fields.Grid_Columns.COLUMN_ERRORBUTTON)
        Catch ex As ScreenDataException
          _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
          _cfg.SetAbortAndClose(ex)
        Finally
          ' The critical error is reported here, so callers only need to check IsAbortAndClose
          ' afterwards, as Configuration.Refresh does.
          If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
      End With
    End Sub

    ''' <summary>
    ''' The import job runs of the event log; they do not depend on the filters.
    ''' </summary>
    Public Sub Refresh_EventLog_CCHTaxReturnImportGrid()
      With _cfg.Fields
        Try
          EventLog_CCHTaxReturnImportGrid_DATA.CacheItem = RENNONOR.DataLayer.EventLog_CCHTaxReturnImport.Get()
          If Not EventLog_CCHTaxReturnImportGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(EventLog_CCHTaxReturnImportGrid_DATA.CacheItem)
          RefreshGrid(.EventLog_CCHTaxReturnImportGrid, EventLog_CCHTaxReturnImportGrid_DATA.CacheItem.Data, Fields.EventLog_CCHTaxReturnImportGrid_Columns.COLUMN_ERRORBUTTON)
        Catch ex As ScreenDataException
          _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
          _cfg.SetAbortAndClose(ex)
        Finally
          If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
      End With
    End Sub

    ''' <summary>
    ''' Adds the grid's row state columns to the data and shows it; a failed save is reported by
    ''' message (GridSaveButton_Click), so the error button column stays hidden.
    ''' </summary>
    Private Sub RefreshGrid(grid As RalnoRo.WinForms.Controls.Grids.Grid, result As DataTable, errorButtonColumn As RalnoRo.WinForms.Controls.Grids.GridColumn)
      grid.ControlPermissions.RuntimePermissionType = WFSC.PermissionType.Visible
      ' These five columns give every fetched row its starting state: valid, not deleted,
      ' unchanged and error-free. Grid_Save later picks rows by COLUMN_HASCHANGED and writes
      ' COLUMN_ERRORFLAG and COLUMN_ERRORTEXT.
      result.Columns.Add(New DataColumn("COLUMN_ISVALID", GetType(Boolean)) With {.DefaultValue = True})
      result.Columns.Add(New DataColumn("COLUMN_ISDELETED", GetType(Boolean)) With {.DefaultValue = False})
      result.Columns.Add(New DataColumn("COLUMN_HASCHANGED", GetType(Boolean)) With {.DefaultValue = False})
      result.Columns.Add(New DataColumn("COLUMN_ERRORFLAG", GetType(Boolean)) With {.DefaultValue = False})
      result.Columns.Add(New DataColumn("COLUMN_ERRORTEXT", GetType(String)) With {.DefaultValue = ""})
      errorButtonColumn.ControlPermissions.DesignPermissionType = WFSC.PermissionType.InvisibleAndDisabled
      ' Dirty flag and error data are reset before binding, so a reload drops unsaved edits and
      ' earlier save errors.
      grid.IsDirty = False
      grid.ErrorData = Nothing
      grid.RefreshGrid(result)
      ' Applied after binding so the permissions reach the newly bound grid.
      grid.ControlPermissions.ApplyPermissionType()
    End Sub

    ''' <summary>
    ''' Saves the Suppress? flag of each changed row; a row that fails keeps its error and counts
    ''' against the grid.
    ''' </summary>
    Public Function Grid_Save() As Boolean
      Dim screenFields As Fields = _cfg.Fields
      ' A clean grid skips the loop, and the result is IsSuccess over whatever counts the grid
      ' already holds.
      If screenFields.Grid.IsDirty Then
        ' Counts restart so that IsSuccess reflects this save only.
        screenFields.Grid.ResetCounts()
        ' A HASCHANGED value of DBNull reads as Nothing, and Nothing = True is not True, so such
        ' rows are skipped.
        For Each changedRow As DataRow In From row As DataRow In screenFields.Grid.Data Where row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) = True Select row
          ' A null ISSUPPRESSED is sent as False through GetValueOrDefault. The log ID is passed
          ' as Integer? as it stands.
          Dim saveProc As DAL.Framework.ProcResult = RENNONOR.DataLayer.CCHTaxReturnImportLog_Suppressed.Execute(changedRow.Field(Of Boolean?)(DAL.Silos.CCHTaxReturnImportLog.Fields.ISSUPPRESSED).GetValueOrDefault(), changedRow.Field(Of Integer?)(DAL.Silos.CCHTaxReturnImportLog.Fields.TAXRETURNIMPORTLOGID))
          If Not saveProc.Success Then
            ' Validation failures are not logged, but every failure still marks its row and
            ' counts. Example: three changed rows with one failure leave ErrorCount 1 and
            ' SuccessCount 2.
            If saveProc.IsNotValidation Then My.Forms.MainForm.LogScreenProcResultError(saveProc)
            changedRow.SetField(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, saveProc.UserErrorMessage)
            changedRow.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
            screenFields.Grid.ErrorCount += 1
          Else
            screenFields.Grid.SuccessCount += 1
          End If
        Next
      End If
      Return screenFields.Grid.IsSuccess
    End Function
#End Region

#Region "Filters"
    Public Sub RefreshMainFilters()
      With _cfg.Fields

        ' Events are suppressed while values and combo items are set, so the filters' change
        ' handlers do not fire.
        WFSV.IsSuppressEvents = True

        ' Filters are cleared only on first load. Later reloads keep the user's values.
        If Not _cfg.IsInitialised Then
          .DBSearchTextFilterTextBox.Value = Nothing
          .CCHImportStatusIDFilterComboBox.SelectedValue = Nothing
          .DateFromFilterDatePicker.Value = Nothing
          .DateToFilterDatePicker.Value = Nothing
          .IsSuppressedFilterCheckBox.IsChecked = False
        End If

        ' The status list is fetched on every call, whether or not a cached item was valid.
        FILTER_PANEL_DATA.CCHImportStatusID_CACHEITEM = RENNONOR.DataLayer.CCHImportStatus.Get()
        ' The exception goes to the caller. Configuration.Refresh calls this inside its Try and
        ' aborts the screen.
        If Not FILTER_PANEL_DATA.CCHImportStatusID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.CCHImportStatusID_CACHEITEM)
        .CCHImportStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.CCHImportStatusID_CACHEITEM.Data,
                                                       DAL.Silos.CCHImportStatus.Fields.CCHIMPORTSTATUSID,
                                                       DAL.Silos.CCHImportStatus.Fields.CCHIMPORTSTATUSNAME)

        WFSV.IsSuppressEvents = False

        ' The Filter button is hidden and disabled while either date is out of range.
        If Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WFSC.PermissionType.Visible
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WFSC.PermissionType.InvisibleAndDisabled
        End If

      End With
    End Sub
#End Region

#Region "Validation"
    ''' <summary>
    ''' All filters are optional; a date outside the pickers' range is not valid.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean
      With _cfg.Fields
        ' Cleared first, so an earlier message disappears once the dates are valid again.
        .Filter_ValidationLabel.Caption = ""
        ' Each picker is checked against its own MinValue and MaxValue. Example: a From date below
        ' its MinValue returns False and shows the message.
        If .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue OrElse .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue OrElse
           .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue OrElse .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue Then
          .Filter_ValidationLabel.Caption = "Please enter a valid date"
          Return False
        End If
        Return True
      End With
    End Function
#End Region

  End Class
End Namespace
