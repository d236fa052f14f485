' Loads two grids for a date range (one per assessor, one a report list also filtered by a chosen
' user), prepares their filter panels and checks whether the filters are valid. Each grid refresh
' fetches a table, stores it in a cache item, and appends five bookkeeping columns. It then merges
' back any rows held in the grid's ErrorData, binds the result and applies permissions. The date
' pickers and the user combo box feed every fetch, so the filter refresh methods must run before
' the grid refreshes. Any load failure is routed through the shared configuration's
' abort-and-close handling.
Imports System.ComponentModel
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Data
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers

Namespace ProjectQuality_AssessorPerformance.Details
  Public Class DataBinder
    ''' <summary>
    ''' Shared screen configuration holding the field controls, spawn parameters, initialisation
    ''' flags and the abort state that every method here reads or sets.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Starts False in the constructor.
    ''' </summary>
    Public Property IsDirty As Boolean

    Public Sub New(configuration As Configuration)
      IsDirty = False
      _cfg = configuration
    End Sub

    Public Sub Refresh_ProjectQuality_ByAssessorGrid()
      Try
        With _cfg.Fields
          ' Fetches by the two main filter dates; the cache item's Data table is the one bound to
          ' the grid below.
          ProjectQuality_ByAssessorGrid_DATA.CacheItem = RENNONOR.DataLayer.ProjectQuality_ByAssessorList.Get(.DateFromFilterDatePicker.Value, .DateToFilterDatePicker.Value)
          ' A failed fetch becomes a ScreenDataException, so the Catch block can pass its
          ' parameter text and user message to SetAbortAndClose.
          If ProjectQuality_ByAssessorGrid_DATA.CacheItem.Success = False Then
            Throw New ScreenDataException(ProjectQuality_ByAssessorGrid_DATA.CacheItem)
          End If
          .ProjectQuality_ByAssessorGrid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

          Dim table = ProjectQuality_ByAssessorGrid_DATA.CacheItem.Data

          ' Every fetched row gets these columns with the defaults valid, not deleted, unchanged,
          ' no error and empty text. The ItemArray copies further down are positional, so this
          ' column order must match the ErrorData table's layout.
          table.Columns.Add(New DataColumn(Fields.ProjectQuality_ByAssessorGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
          table.Columns.Add(New DataColumn(Fields.ProjectQuality_ByAssessorGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          table.Columns.Add(New DataColumn(Fields.ProjectQuality_ByAssessorGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          table.Columns.Add(New DataColumn(Fields.ProjectQuality_ByAssessorGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          table.Columns.Add(New DataColumn(Fields.ProjectQuality_ByAssessorGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

          ' ErrorData holds rows kept from an earlier pass; they are laid over the fresh data so
          ' their edits and error text reappear in the grid.
          If .ProjectQuality_ByAssessorGrid.ErrorData IsNot Nothing Then
            Dim ValidationErrorMessages As New List(Of String)

            For Each row As DataRow In .ProjectQuality_ByAssessorGrid.ErrorData.Rows
              ' CompletedByUID is the key that matches an error row to a fetched row.
              Dim uid As Integer? = row.Field(Of Integer?)(Fields.ProjectQuality_ByAssessorGrid_Columns.CompletedByUID.ColumnName)

              If uid.HasValue Then
                ' The query is only evaluated by Any and by updateQuery(0), which takes the first
                ' matching fetched row.
                Dim updateQuery =
                  From row1 In table.Rows.Cast(Of DataRow)
                  Where row1.Field(Of Integer?)(Fields.ProjectQuality_ByAssessorGrid_Columns.CompletedByUID.ColumnName) = uid
                  Select row1

                ' If no fetched row has the key, a message line is built instead: the key column
                ' name, a colon, the key, a line break, then the error text from its first '*'
                ' onward. For key 12 this gives "<column>: 12", a line break, and the starred part
                ' of the error text.
                If updateQuery.Any = False Then
                  Dim errortextmessage As String = row.Field(Of String)(Fields.ProjectQuality_ByAssessorGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                  ValidationErrorMessages.Add(String.Format("{0}: {1}{2}{3}", Fields.ProjectQuality_ByAssessorGrid_Columns.CompletedByUID.ColumnName, uid, vbCrLf, If(errortextmessage.Substring(errortextmessage.IndexOf("*"c)) & vbCrLf, "")))
                Else
                  Dim datarow As DataRow = updateQuery(0)
                  Dim index As Integer = table.Rows.IndexOf(datarow)

                  ' The whole matching row is overwritten in place, so it keeps its position in
                  ' the grid.
                  table.Rows(index).ItemArray = row.ItemArray
                End If
              Else
                'Insert row
                Dim newrow As DataRow = table.NewRow
                ' A row without a key has no fetched counterpart, so it is always added. Each one
                ' is inserted at index 0, so error rows A then B end up with B above A at the top.
                newrow.ItemArray = row.ItemArray

                table.Rows.InsertAt(newrow, 0)
              End If
            Next

            ' All unmatched keys are reported together in a single dialog.
            If ValidationErrorMessages.Count > 0 Then MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{Join(ValidationErrorMessages.ToArray(), vbCrLf)}", False)

            ' The error button stays visible if at least one error row reached the grid. With 3
            ' error rows and 1 unmatched, 3 > 1 gives ReadOnly. With 2 rows that are both
            ' unmatched, 2 > 2 is false and it is Hidden.
            If .ProjectQuality_ByAssessorGrid.ErrorData.Rows.Count > ValidationErrorMessages.Count Then
              Fields.ProjectQuality_ByAssessorGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            Else
              Fields.ProjectQuality_ByAssessorGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            End If

            ' The grid now carries re-applied rows, so it is flagged dirty; a load with no
            ' ErrorData sets it back to False.
            .ProjectQuality_ByAssessorGrid.IsDirty = True
          Else
            Fields.ProjectQuality_ByAssessorGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            .ProjectQuality_ByAssessorGrid.IsDirty = False
          End If

          ' Clearing ErrorData stops the next refresh from applying the same rows again.
          .ProjectQuality_ByAssessorGrid.ErrorData = Nothing
          .ProjectQuality_ByAssessorGrid.RefreshGrid(table)

          ' Permissions are applied after binding, so the runtime Enabled state and the error
          ' button's design setting take effect on the refreshed grid.
          .ProjectQuality_ByAssessorGrid.ControlPermissions.ApplyPermissionType()
        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        ' Runs after either Catch as well as after success; the critical error screen opens only
        ' if an abort was flagged.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Same flow as the assessor grid, but rows are keyed on ProjectQualityID, and the fetch also
    ''' takes the user chosen on the report tab.
    ''' </summary>
    Public Sub Refresh_ProjectQuality_ReportGrid()
      Try
        With _cfg.Fields
          ' The five leading Nothing arguments leave those criteria unset; only user and dates
          ' narrow the list.
          ProjectQuality_ReportGrid_DATA.CacheItem = RENNONOR.DataLayer.ProjectQuality_ReportList.Get(Nothing, Nothing, Nothing, Nothing, Nothing, .ProjectQuality_Report_CompletedByUIDFilterComboBox.SelectedValue, .DateFromFilterDatePicker.Value, .DateToFilterDatePicker.Value)
          If ProjectQuality_ReportGrid_DATA.CacheItem.Success = False Then
            Throw New ScreenDataException(ProjectQuality_ReportGrid_DATA.CacheItem)
          End If
          .ProjectQuality_ReportGrid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

          Dim table = ProjectQuality_ReportGrid_DATA.CacheItem.Data

          table.Columns.Add(New DataColumn(Fields.ProjectQuality_ReportGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
          table.Columns.Add(New DataColumn(Fields.ProjectQuality_ReportGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          table.Columns.Add(New DataColumn(Fields.ProjectQuality_ReportGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          table.Columns.Add(New DataColumn(Fields.ProjectQuality_ReportGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          table.Columns.Add(New DataColumn(Fields.ProjectQuality_ReportGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

          If .ProjectQuality_ReportGrid.ErrorData IsNot Nothing Then
            Dim ValidationErrorMessages As New List(Of String)

            For Each row As DataRow In .ProjectQuality_ReportGrid.ErrorData.Rows
              ' ProjectQualityID is the key that matches an error row to a fetched row in this
              ' grid.
              Dim uid As Integer? = row.Field(Of Integer?)(Fields.ProjectQuality_ReportGrid_Columns.ProjectQualityID.ColumnName)

              If uid.HasValue Then
                Dim updateQuery =
                  From row1 In table.Rows.Cast(Of DataRow)
                  Where row1.Field(Of Integer?)(Fields.ProjectQuality_ReportGrid_Columns.ProjectQualityID.ColumnName) = uid
                  Select row1

                If updateQuery.Any = False Then
                  Dim errortextmessage As String = row.Field(Of String)(Fields.ProjectQuality_ReportGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                  ValidationErrorMessages.Add(String.Format("{0}: {1}{2}{3}", Fields.ProjectQuality_ReportGrid_Columns.ProjectQualityID.ColumnName, uid, vbCrLf, If(errortextmessage.Substring(errortextmessage.IndexOf("*"c)) & vbCrLf, "")))
                Else
                  Dim datarow As DataRow = updateQuery(0)
                  Dim index As Integer = table.Rows.IndexOf(datarow)

                  table.Rows(index).ItemArray = row.ItemArray
                End If
              Else
                'Insert row
                Dim newrow As DataRow = table.NewRow
                newrow.ItemArray = row.ItemArray

                table.Rows.InsertAt(newrow, 0)
              End If
            Next

            If ValidationErrorMessages.Count > 0 Then MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{Join(ValidationErrorMessages.ToArray(), vbCrLf)}", False)

            ' Same rule as the assessor grid: ReadOnly if any error row was shown, otherwise
            ' Hidden.
            If .ProjectQuality_ReportGrid.ErrorData.Rows.Count > ValidationErrorMessages.Count Then
              Fields.ProjectQuality_ReportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            Else
              Fields.ProjectQuality_ReportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            End If

            .ProjectQuality_ReportGrid.IsDirty = True
          Else
            Fields.ProjectQuality_ReportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            .ProjectQuality_ReportGrid.IsDirty = False
          End If

          .ProjectQuality_ReportGrid.ErrorData = Nothing
          .ProjectQuality_ReportGrid.RefreshGrid(table)

          .ProjectQuality_ReportGrid.ControlPermissions.ApplyPermissionType()
        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

#Region "--- MAIN FILTER PANEL ---"

    Public Sub RefreshMainFilters()
      With _cfg.Fields
        ' Events are suppressed while values are set in code, so the date pickers' change handling
        ' does not run during setup.
        WFSV.IsSuppressEvents = True

        ' The dates are cleared only on the first pass, so later refreshes keep whatever the user
        ' entered. Spawn values, when present, then override the cleared dates.
        If (_cfg.IsInitialised = False) Then
          .DateFromFilterDatePicker.Value = Nothing
          .DateToFilterDatePicker.Value = Nothing
        End If
        If _cfg.IsInitialised = False AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then .DateFromFilterDatePicker.Value = _cfg.SpawnParameters.DateFrom
        If _cfg.IsInitialised = False AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then .DateToFilterDatePicker.Value = _cfg.SpawnParameters.DateTo

        WFSV.IsSuppressEvents = False

        ' The filter button appears only when Filters_IsValid accepts both dates.
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
        End If
      End With
    End Sub

#End Region

#Region "--- TAB FILTER PANELS ---"

    Public Sub RefreshTabFilters_ProjectQuality_ReportTab()
      Try
        With _cfg.Fields
          ' The user list for the report tab's combo box comes from the simple user list; a failed
          ' fetch aborts the screen like the grid loads.
          TAB_PROJECTQUALITY_REPORT_FILTER_DATA.CompletedByUID_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get()
          If TAB_PROJECTQUALITY_REPORT_FILTER_DATA.CompletedByUID_CACHEITEM.Success = False Then Throw New ScreenDataException(TAB_PROJECTQUALITY_REPORT_FILTER_DATA.CompletedByUID_CACHEITEM)

          WFSV.IsSuppressEvents = True

          ' Binds DBUSERID as the value and DISPLAYNAME as the shown text, with events suppressed
          ' during the fill.
          .ProjectQuality_Report_CompletedByUIDFilterComboBox.Initialize(TAB_PROJECTQUALITY_REPORT_FILTER_DATA.CompletedByUID_CACHEITEM.Data, Common.DAL.Silos.DBUser_SimpleList.Fields.DBUSERID, Common.DAL.Silos.DBUser_SimpleList.Fields.DISPLAYNAME)

          WFSV.IsSuppressEvents = False

          ' The spawn user is preselected only before the tab is initialised, so a later choice by
          ' the user is not overwritten. It is set after event suppression has been lifted.
          If _cfg.SpawnParameters.ProjectQuality_Report_CompletedByUID.HasValue AndAlso _cfg.ProjectQuality_ReportTab_IsInitialised = False Then .ProjectQuality_Report_CompletedByUIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ProjectQuality_Report_CompletedByUID
        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

#End Region

#Region "--- VALIDATION ---"

    ''' <summary>
    ''' Both dates must be present and each must lie within its own picker's MinValue and MaxValue.
    ''' Each If(...) yields False, meaning "not out of range", when the value is missing. The
    ''' HasValue checks already rule that case out.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean
      With _cfg.Fields

        Return .DateFromFilterDatePicker.Value.HasValue AndAlso
               .DateToFilterDatePicker.Value.HasValue AndAlso
               Not If(.DateFromFilterDatePicker.Value IsNot Nothing AndAlso .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue, False) AndAlso
               Not If(.DateFromFilterDatePicker.Value IsNot Nothing AndAlso .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue, False) AndAlso
               Not If(.DateToFilterDatePicker.Value IsNot Nothing AndAlso .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue, False) AndAlso
               Not If(.DateToFilterDatePicker.Value IsNot Nothing AndAlso .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue, False)
      End With
    End Function

    ''' <summary>
    ''' Returns True unconditionally, whatever the report tab's combo box holds.
    ''' </summary>
    Public Function ProjectQuality_ReportTabFilters_IsValid() As Boolean
      With _cfg.Fields

        Return True

      End With
    End Function

#End Region
  End Class
End Namespace
