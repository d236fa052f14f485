Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common.Helpers


Namespace Project_DIRKPIPerformance.Details

  ''' <summary>
  ''' Loads the filter lists and both grids of the screen from the data layer, and puts unsaved rows
  ''' from a failed save back into the fresh data. All screen state is reached through the
  ''' configuration held here.
  ''' </summary>
  Public Class DataBinder

    'The configuration object of the screen
    Private ReadOnly _cfg As Configuration


    'Use this flag to determine if the screen has data in a manner that needs to be saved
    Public Property IsDirty As Boolean = False

    'The constructor: We demand a valid configuration object to initialise with
    Sub New(configuration As Configuration)
      _cfg = configuration
    End Sub

    'Refresh the data in the list box
    Public Sub Refresh_Project_DIRKPIPerformanceSummaryGrid()
      With _cfg.Fields
        Try

          'Get fresh data from the DAO layer
          Project_DIRKPIPerformanceSummaryGrid_DATA.CacheItem = DataLayer.Project_DIRKPIPerformanceSummaryList.Get(.DateFromFilterDatePicker.Value, .DateToFilterDatePicker.Value, .OfficeIDFilterComboBox.SelectedValue, .WorkflowTypeIDFilterComboBox.SelectedValue, .HasNoParentProjectFilterCheckBox.IsChecked, .TeamRoleIDFilterComboBox.SelectedValue)

          'Check if the dao layer routine returned an error
          If Not Project_DIRKPIPerformanceSummaryGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(Project_DIRKPIPerformanceSummaryGrid_DATA.CacheItem)

          'Set grid permissions
          .Project_DIRKPIPerformanceSummaryGrid.ControlPermissions.RuntimePermissionType = PermissionType.Inherit

          'Get the data table that was returned
          Dim dt As DataTable = Project_DIRKPIPerformanceSummaryGrid_DATA.CacheItem.Data

          'Add columns CACHE_ISVALID and COLUMN_ISDELETED
          dt.Columns.Add(New DataColumn(Fields.Project_DIRKPIPerformanceSummaryGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
          ' Like the column above it, each added column must not already exist in the returned
          ' table, because Columns.Add throws on a duplicate name. The defaults mark fresh rows as
          ' valid, not deleted, unchanged and without error.
          dt.Columns.Add(New DataColumn(Fields.Project_DIRKPIPerformanceSummaryGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          dt.Columns.Add(New DataColumn(Fields.Project_DIRKPIPerformanceSummaryGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          dt.Columns.Add(New DataColumn(Fields.Project_DIRKPIPerformanceSummaryGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          dt.Columns.Add(New DataColumn(Fields.Project_DIRKPIPerformanceSummaryGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

          'We may have explicit, unsaved row data in ErrorData
          If .Project_DIRKPIPerformanceSummaryGrid.ErrorData IsNot Nothing Then

            ' Collects the keys of error rows whose row is no longer in the fresh data. These rows
            ' cannot be put back and are listed in one message after the loop.
            Dim rowsNotPreserved As New List(Of String)
            For Each errorrow As DataRow In .Project_DIRKPIPerformanceSummaryGrid.ErrorData.Rows
              'Get the primary key of the row
              Dim rowpk1 As Integer? = errorrow.Field(Of Integer?)(Fields.Project_DIRKPIPerformanceSummaryGrid_Columns.RoleKPIReportStatusID.ColumnName)

              'Locate corresponding row in the fresh data and update it
              If rowpk1.HasValue Then
                ' Only the first row with a matching key is replaced. Any other rows with the same
                ' key keep their fresh values.
                Dim rowindex = (From row In dt.Rows.Cast(Of DataRow)() Select row Where row.Field(Of Integer?)(Fields.Project_DIRKPIPerformanceSummaryGrid_Columns.RoleKPIReportStatusID.ColumnName) = rowpk1).Select(Function(row) row)
                If rowindex.Any Then
                  ' ItemArray is copied by position, so ErrorData must have the same column layout
                  ' as dt, including the five status columns added above. The whole row is
                  ' replaced, so the unsaved values and the error flag and text win over the fresh
                  ' values from the database.
                  dt.Rows(dt.Rows.IndexOf(rowindex(0))).ItemArray = errorrow.ItemArray
                Else
                  Dim errorText = errorrow.Field(Of String)(Fields.Project_DIRKPIPerformanceSummaryGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                  rowsNotPreserved.Add($"{Fields.Project_DIRKPIPerformanceSummaryGrid_Columns.RoleKPIReportStatusID.ColumnName}: {rowpk1}{vbCrLf}{If(errorText.Substring(errorText.IndexOf("*"c)) & vbCrLf, "")}")
                End If
              Else
                'Add a new record explicitly
                Dim newErrorRow As DataRow = dt.NewRow()
                newErrorRow.ItemArray = errorrow.ItemArray
                ' Each row without a key is inserted at the top, so new rows end up in reverse
                ' order. For example, error rows A then B are shown as B above A.
                dt.Rows.InsertAt(newErrorRow, 0)
              End If
            Next

            If rowsNotPreserved.Count > 0 Then
              MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, rowsNotPreserved.ToArray)}")
            End If

            'Show or hide Error button column on grid
            If .Project_DIRKPIPerformanceSummaryGrid.ErrorData.Rows.Count > rowsNotPreserved.Count Then
              Fields.Project_DIRKPIPerformanceSummaryGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Include
            Else
              Fields.Project_DIRKPIPerformanceSummaryGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Exclude
            End If

            'Grid has been modified
            .Project_DIRKPIPerformanceSummaryGrid.IsDirty = True
          Else
            'Hide Error button column on grid
            Fields.Project_DIRKPIPerformanceSummaryGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Exclude
            .Project_DIRKPIPerformanceSummaryGrid.IsDirty = False
          End If

          ' ErrorData is cleared only after it has been merged into dt, so a later refresh does
          ' not apply the same rows again. If an exception is raised before this line, ErrorData
          ' is kept.
          .Project_DIRKPIPerformanceSummaryGrid.ErrorData = Nothing

          'Refresh the underlying datasource
          .Project_DIRKPIPerformanceSummaryGrid.RefreshGrid(dt)

          .Project_DIRKPIPerformanceSummaryGrid.ControlPermissions.ApplyPermissionType()

        Catch ex As ScreenDataException
          _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
          _cfg.SetAbortAndClose(ex)
        Finally
          'In case of any errors
          If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
      End With

    End Sub

    'Refresh the data in the list box
    Public Sub Refresh_Project_DIRKPIPerformanceGrid()
      ' Same steps as the summary refresh. Here rows are matched on ProjectID, and the report
      ' status filter of the tab is also passed to the data layer.
      With _cfg.Fields
        Try

          'Get fresh data from the DAO layer
          Project_DIRKPIPerformanceGrid_DATA.CacheItem = DataLayer.Project_DIRKPIPerformanceList.Get(.DateFromFilterDatePicker.Value, .DateToFilterDatePicker.Value, .OfficeIDFilterComboBox.SelectedValue, .WorkflowTypeIDFilterComboBox.SelectedValue, .HasNoParentProjectFilterCheckBox.IsChecked, .TeamRoleIDFilterComboBox.SelectedValue, .Project_DIRKPIPerformance_RoleKPIReportStatusIDFilterComboBox.SelectedValue)

          'Check if the dao layer routine returned an error
          If Not Project_DIRKPIPerformanceGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(Project_DIRKPIPerformanceGrid_DATA.CacheItem)

          'Set grid permissions
          .Project_DIRKPIPerformanceGrid.ControlPermissions.RuntimePermissionType = PermissionType.Inherit

          'Get the data table that was returned
          Dim dt As DataTable = Project_DIRKPIPerformanceGrid_DATA.CacheItem.Data

          'Add columns CACHE_ISVALID and COLUMN_ISDELETED
          dt.Columns.Add(New DataColumn(Fields.Project_DIRKPIPerformanceGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
          dt.Columns.Add(New DataColumn(Fields.Project_DIRKPIPerformanceGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          dt.Columns.Add(New DataColumn(Fields.Project_DIRKPIPerformanceGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          dt.Columns.Add(New DataColumn(Fields.Project_DIRKPIPerformanceGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          dt.Columns.Add(New DataColumn(Fields.Project_DIRKPIPerformanceGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

          'We may have explicit, unsaved row data in ErrorData
          If .Project_DIRKPIPerformanceGrid.ErrorData IsNot Nothing Then

            Dim rowsNotPreserved As New List(Of String)
            For Each errorrow As DataRow In .Project_DIRKPIPerformanceGrid.ErrorData.Rows
              'Get the primary key of the row
              Dim rowpk1 As Integer? = errorrow.Field(Of Integer?)(Fields.Project_DIRKPIPerformanceGrid_Columns.ProjectID.ColumnName)

              'Locate corresponding row in the fresh data and update it
              If rowpk1.HasValue Then
                Dim rowindex = (From row In dt.Rows.Cast(Of DataRow)() Select row Where row.Field(Of Integer?)(Fields.Project_DIRKPIPerformanceGrid_Columns.ProjectID.ColumnName) = rowpk1).Select(Function(row) row)
                If rowindex.Any Then
                  dt.Rows(dt.Rows.IndexOf(rowindex(0))).ItemArray = errorrow.ItemArray
                Else
                  Dim errorText = errorrow.Field(Of String)(Fields.Project_DIRKPIPerformanceGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                  rowsNotPreserved.Add($"{Fields.Project_DIRKPIPerformanceGrid_Columns.ProjectID.ColumnName}: {rowpk1}{vbCrLf}{If(errorText.Substring(errorText.IndexOf("*"c)) & vbCrLf, "")}")
                End If
              Else
                'Add a new record explicitly
                Dim newErrorRow As DataRow = dt.NewRow()
                newErrorRow.ItemArray = errorrow.ItemArray
                dt.Rows.InsertAt(newErrorRow, 0)
              End If
            Next

            If rowsNotPreserved.Count > 0 Then
              MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, rowsNotPreserved.ToArray)}")
            End If

            'Show or hide Error button column on grid
            If .Project_DIRKPIPerformanceGrid.ErrorData.Rows.Count > rowsNotPreserved.Count Then
              Fields.Project_DIRKPIPerformanceGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Include
            Else
              Fields.Project_DIRKPIPerformanceGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Exclude
            End If

            'Grid has been modified
            .Project_DIRKPIPerformanceGrid.IsDirty = True
          Else
            'Hide Error button column on grid
            Fields.Project_DIRKPIPerformanceGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Exclude
            .Project_DIRKPIPerformanceGrid.IsDirty = False
          End If

          .Project_DIRKPIPerformanceGrid.ErrorData = Nothing

          'Refresh the underlying datasource
          .Project_DIRKPIPerformanceGrid.RefreshGrid(dt)

          .Project_DIRKPIPerformanceGrid.ControlPermissions.ApplyPermissionType()

        Catch ex As ScreenDataException
          _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
          _cfg.SetAbortAndClose(ex)
        Finally
          'In case of any errors
          If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
      End With
    End Sub


    'Refresh the data sources for the filter panel
    Public Sub RefreshMainFilters()

      ' There is no exception handler here. A failed lookup raises ScreenDataException to the
      ' caller.
      With _cfg.Fields

        'Suppress events while loading the filter data
        WFSV.IsSuppressEvents = True

        'Clear filter on initialisation
        If Not _cfg.IsInitialised Then
          ' On the first load the filters are cleared first, so the spawn values set below start
          ' from an empty panel.
          .DateFromFilterDatePicker.Value = Nothing
          .DateToFilterDatePicker.Value = Nothing
          .TeamRoleIDFilterComboBox.SelectedValue = Nothing
          .OfficeIDFilterComboBox.SelectedValue = Nothing
          .WorkflowTypeIDFilterComboBox.SelectedValue = Nothing
          .HasNoParentProjectFilterCheckBox.IsChecked = False
        End If

        'Spawn call overrides
        If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then .DateFromFilterDatePicker.Value = _cfg.SpawnParameters.DateFrom
        If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then .DateToFilterDatePicker.Value = _cfg.SpawnParameters.DateTo

        'Set the data source for the TeamRoleIDFilterComboBox
        FILTER_PANEL_DATA.TeamRoleID_CACHEITEM = DataLayer.TeamRole.Get(Nothing, True, Nothing)
        If Not FILTER_PANEL_DATA.TeamRoleID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.TeamRoleID_CACHEITEM)
        ' The spawn selection below is set only after Initialize has loaded the list it selects
        ' from.
        .TeamRoleIDFilterComboBox.Initialize(FILTER_PANEL_DATA.TeamRoleID_CACHEITEM.Data, TeamRole.Fields.TEAMROLEID, TeamRole.Fields.TEAMROLENAME)

        'Make spawn call overrides
        If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then .TeamRoleIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.TeamRoleID

        'Set the data source for the OfficeIDFilterComboBox
        FILTER_PANEL_DATA.OfficeID_CACHEITEM = DataLayer.Office_SimpleList.Get(Nothing)
        If Not FILTER_PANEL_DATA.OfficeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.OfficeID_CACHEITEM)
        .OfficeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.OfficeID_CACHEITEM.Data, Office_SimpleList.Fields.OFFICEID, Office_SimpleList.Fields.OFFICENAME)

        'Make spawn call overrides
        If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then .OfficeIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.OfficeID

        'Set the data source for the WorkflowTypeIDFilterComboBox
        FILTER_PANEL_DATA.WorkflowTypeID_CACHEITEM = DataLayer.WorkflowType.Get(Nothing, Nothing)
        If Not FILTER_PANEL_DATA.WorkflowTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.WorkflowTypeID_CACHEITEM)
        .WorkflowTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.WorkflowTypeID_CACHEITEM.Data, WorkflowType.Fields.WORKFLOWTYPEID, WorkflowType.Fields.WORKFLOWTYPENAME)

        'Make spawn call overrides
        If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then .WorkflowTypeIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.WorkflowTypeID

        'Set the data source for HasNoParentProjectFilterCheckBox
        If Not _cfg.IsInitialised Then
          ' On a first load that is not spawned, the checkbox defaults to checked. This overrides
          ' the False set during clearing. A spawned call uses its own value.
          If Not _cfg.SpawnParameters.HasSpawnCallValue Then .HasNoParentProjectFilterCheckBox.IsChecked = True
          If _cfg.SpawnParameters.HasSpawnCallValue Then .HasNoParentProjectFilterCheckBox.IsChecked = _cfg.SpawnParameters.HasNoParentProject
        End If

        'Restore event handling
        WFSV.IsSuppressEvents = False

        ' This check runs after events are restored and after the spawn values are applied. While
        ' either date is missing or out of range, the filter button is excluded.
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Inherit
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Exclude
        End If
      End With

    End Sub

    'Refresh the data sources for the filter panel
    Public Sub RefreshTabFilters_Project_DIRKPIPerformanceTab()
      ' Loads the report status list for the tab. A spawned value is applied only once, before the
      ' tab is initialised.
      Try

        'Local instance of fields class
        With _cfg.Fields

          'Set the data source for the Project_DIRKPIPerformance_RoleKPIReportStatusIDFilterComboBox
          TAB_PROJECT_DIRKPIPERFORMANCE_FILTER_DATA.RoleKPIReportStatusID_CACHEITEM = DataLayer.KPIReportStatus.Get()
          If Not TAB_PROJECT_DIRKPIPERFORMANCE_FILTER_DATA.RoleKPIReportStatusID_CACHEITEM.Success Then Throw New ScreenDataException(TAB_PROJECT_DIRKPIPERFORMANCE_FILTER_DATA.RoleKPIReportStatusID_CACHEITEM)

          ' Events are suppressed only while the list is loaded. The spawn selection below runs
          ' with events enabled.
          WFSV.IsSuppressEvents = True
          .Project_DIRKPIPerformance_RoleKPIReportStatusIDFilterComboBox.Initialize(TAB_PROJECT_DIRKPIPERFORMANCE_FILTER_DATA.RoleKPIReportStatusID_CACHEITEM.Data, KPIReportStatus.Fields.KPIREPORTSTATUSID, KPIReportStatus.Fields.KPIREPORTSTATUSNAME)
          WFSV.IsSuppressEvents = False

          'Make spawn call overrides
          If _cfg.SpawnParameters.Project_DIRKPIPerformance_RoleKPIReportStatusID.HasValue AndAlso Not _cfg.Project_DIRKPIPerformanceTab_IsInitialised Then .Project_DIRKPIPerformance_RoleKPIReportStatusIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.Project_DIRKPIPerformance_RoleKPIReportStatusID

        End With

      Catch exDAL As ScreenDataException
        _cfg.SetAbortAndClose(exDAL, exDAL.Message, exDAL.ParameterText, exDAL.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        'In case anything went wrong while refreshing data
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub


    'Filter conditions validation
    Public Function Filters_IsValid() As Boolean
      With _cfg.Fields
        ' Both dates are required. Each date must also lie within its own picker's MinValue and
        ' MaxValue.
        If .DateFromFilterDatePicker.Value Is Nothing Then Return False
        If .DateToFilterDatePicker.Value Is Nothing Then Return False
        If .DateFromFilterDatePicker.Value IsNot Nothing AndAlso .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue Then Return False
        If .DateFromFilterDatePicker.Value IsNot Nothing AndAlso .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue Then Return False
        If .DateToFilterDatePicker.Value IsNot Nothing AndAlso .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue Then Return False
        If .DateToFilterDatePicker.Value IsNot Nothing AndAlso .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue Then Return False
        Return True
      End With
    End Function

    'Filter conditions validation
    Public Function Project_DIRKPIPerformanceTabFilters_IsValid() As Boolean
      ' The tab has no required filters, so it always counts as valid.
      With _cfg.Fields
        Return True
      End With
    End Function

  End Class
End Namespace
