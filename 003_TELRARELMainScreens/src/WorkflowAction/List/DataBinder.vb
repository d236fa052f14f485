Imports RalnoRo.WinForms.Controls.Grids
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace WorkflowAction.List
  ''' <summary>
  ''' Loads the WorkflowAction grid and saves its edited rows, as the exchange rate sources list does.
  ''' </summary>
  Public Class DataBinder
    ''' <summary>
    ''' Shared Configuration whose Fields supply the filter values and the grid that this class
    ''' loads and saves.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Refresh reloads the filter lists while this is True. Refresh's Finally clears it after an
    ''' abort that is not a validation failure.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Sub New(ByVal configuration As Configuration)
      _cfg = configuration
    End Sub

    ''' <summary>
    ''' The grid's lookup columns are loaded first. Then the rows are fetched for the current
    ''' filters, and bookkeeping columns are added. Rows that failed the last save are merged back
    ''' in, the result is bound, and permissions are applied. Any failure aborts the screen through
    ''' the Finally block.
    ''' </summary>
    Public Sub Refresh_Grid()
      Dim screenFields As Fields = _cfg.Fields
      Try
        RefreshGridCombos_Grid()
        With screenFields
          ' The two combo SelectedValue values and the two check box states are the query's only
          ' criteria.
          Grid_DATA.CacheItem = RENNONOR.DataLayer.WorkflowAction.[Get](WorkflowStatusID:=.WorkflowStatusIDFilterComboBox.SelectedValue, WorkflowTypeID:=.WorkflowTypeIDFilterComboBox.SelectedValue, IsActive:=.IsActiveFilterCheckBox.IsChecked, IsNotUniversal:=.IsNotUniversalFilterCheckBox.IsChecked)
        End With
        If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False)
        Dim data As DataTable = Grid_DATA.CacheItem.Data
        ' These five columns exist only on the screen side. Grid_Save reads the deleted and
        ' changed flags and writes the error flag and text; the defaults mark a row as valid,
        ' kept, unchanged and error free.
        data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
        data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
        ' Rows that failed to save come back with their error text, so the user can correct them.
        If screenFields.Grid.ErrorData IsNot Nothing Then
          For Each errorDataRow As DataRow In screenFields.Grid.ErrorData.Rows
            ' Error rows are matched to fetched rows by WorkflowActionID. A matched row is
            ' overwritten with the error row's values. A row with no ID, or whose ID was not
            ' fetched, is inserted at index 0. For example, two failed new rows A then B end up as
            ' B, A at the top.
            Dim gridRowID As Integer? = errorDataRow.Field(Of Integer?)(Fields.Grid_Columns.WorkflowActionID.ColumnName)
            Dim existing = If(gridRowID.HasValue, data.AsEnumerable.FirstOrDefault(Function(r) r.Field(Of Integer?)(Fields.Grid_Columns.WorkflowActionID.ColumnName) = gridRowID), Nothing)
            If existing IsNot Nothing Then
              ' ItemArray copying relies on ErrorData having the same column layout as the fetched
              ' table plus the five added columns, which holds because Grid_Save clones it from
              ' Grid.Data.
              existing.ItemArray = errorDataRow.ItemArray
            Else
              Dim newDataRow As DataRow = data.NewRow
              newDataRow.ItemArray = errorDataRow.ItemArray
              data.Rows.InsertAt(newDataRow, 0)
            End If
          Next
          ' While failed rows are on show, the error button column is visible, inserts are
          ' blocked, and the grid stays dirty, so the next save sends them again.
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
          screenFields.Grid.IsInsertable = False
          screenFields.Grid.IsDirty = True
        Else
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          screenFields.Grid.IsInsertable = True
          screenFields.Grid.IsDirty = False
        End If
        ' Cleared after the merge, so a later refresh does not merge the same failures twice;
        ' Grid_Save builds it again on the next failure.
        screenFields.Grid.ErrorData = Nothing
        screenFields.Grid.RefreshGrid(data)
        screenFields.Grid.ControlPermissions.ApplyPermissionType()
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Fills the grid's drop-down columns from their lookup lists.
    ''' </summary>
    Private Sub RefreshGridCombos_Grid()
      With _cfg.Fields
        ' The status list is fetched twice, once for each of the two status columns, and each
        ' result is kept in its own cache item.
        Grid_DATA.WorkflowStatusID_CACHEITEM = RENNONOR.DataLayer.WorkflowStatus_SimpleList.[Get]()
        If Not Grid_DATA.WorkflowStatusID_CACHEITEM.Success Then Throw New ScreenDataException(Grid_DATA.WorkflowStatusID_CACHEITEM)
        .Grid.SetComboData(Fields.Grid_Columns.WorkflowStatusID, Grid_DATA.WorkflowStatusID_CACHEITEM.Data)
        Grid_DATA.AssignToWorkflowStatusID_CACHEITEM = RENNONOR.DataLayer.WorkflowStatus_SimpleList.[Get]()
        If Not Grid_DATA.AssignToWorkflowStatusID_CACHEITEM.Success Then Throw New ScreenDataException(Grid_DATA.AssignToWorkflowStatusID_CACHEITEM)
        .Grid.SetComboData(Fields.Grid_Columns.AssignToWorkflowStatusID, Grid_DATA.AssignToWorkflowStatusID_CACHEITEM.Data)
        Grid_DATA.AssignToTeamRoleID_CACHEITEM = RENNONOR.DataLayer.TeamRole.[Get]()
        If Not Grid_DATA.AssignToTeamRoleID_CACHEITEM.Success Then Throw New ScreenDataException(Grid_DATA.AssignToTeamRoleID_CACHEITEM)
        .Grid.SetComboData(Fields.Grid_Columns.AssignToTeamRoleID, Grid_DATA.AssignToTeamRoleID_CACHEITEM.Data)
      End With
    End Sub

    ''' <summary>
    ''' Sets the filters' first values; only check boxes are used as filters here.
    ''' </summary>
    Public Sub RefreshMainFilters()
      With _cfg.Fields
        ' Events are suppressed while the filter controls are set, so the Controller's filter
        ' handlers are not meant to react to these programmatic changes.
        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
        ' A first load lists the active rows only.
        If Not _cfg.IsInitialised Then .IsNotUniversalFilterCheckBox.IsChecked = True
        ' A first load lists the active rows only.
        If Not _cfg.IsInitialised Then .IsActiveFilterCheckBox.IsChecked = True
        ' Each call reinitialises both combos from freshly fetched lists. A failed fetch throws
        ' ScreenDataException to the caller before suppression is turned off.
        FILTER_PANEL_DATA.WorkflowTypeID_CACHEITEM = RENNONOR.DataLayer.WorkflowType.[Get]()
        If Not FILTER_PANEL_DATA.WorkflowTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.WorkflowTypeID_CACHEITEM)
        .WorkflowTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.WorkflowTypeID_CACHEITEM.Data, Silos.WorkflowType.Fields.WORKFLOWTYPEID, Silos.WorkflowType.Fields.WORKFLOWTYPENAME)
        FILTER_PANEL_DATA.WorkflowStatusID_CACHEITEM = RENNONOR.DataLayer.WorkflowStatus.[Get]()
        If Not FILTER_PANEL_DATA.WorkflowStatusID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.WorkflowStatusID_CACHEITEM)
        .WorkflowStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.WorkflowStatusID_CACHEITEM.Data, Silos.WorkflowStatus.Fields.WORKFLOWSTATUSID, Silos.WorkflowStatus.Fields.WORKFLOWSTATUSNAME)
        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
      End With
    End Sub

    ''' <summary>
    ''' A workflow type must be selected. The status combo and both check boxes may be left at any
    ''' value.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean
      'REQUIRED CRITERIA
      If Not _cfg.Fields.WorkflowTypeIDFilterComboBox.SelectedValue.HasValue Then Return False

      Return True
    End Function

    ''' <summary>
    ''' Nothing is sent unless the grid is dirty. Deletions go first, then changed rows not marked
    ''' deleted, so a row flagged both ways is only deleted. A row whose deleted flag is null is
    ''' sent by neither loop. Each failure is counted and its row copied into ErrorData for
    ''' Refresh_Grid to merge back. For example, three deletions with one failure give ErrorCount 1
    ''' and SuccessCount 2.
    ''' </summary>
    Public Function Grid_Save() As Boolean
      Dim screenFields As Fields = _cfg.Fields
      If screenFields.Grid.IsDirty Then
        screenFields.Grid.ResetCounts()
        For Each deletedRow As DataRow In From row As DataRow In screenFields.Grid.Data Where row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) = True Select row
          Dim saveProc As ProcResult = RENNONOR.DataLayer.WorkflowAction.[Delete](deletedRow.Field(Of Integer?)(Silos.WorkflowAction.Fields.WORKFLOWACTIONID))
          If Not saveProc.Success Then
            ' Validation failures are not logged, but they are still flagged and kept like any
            ' other failure.
            If saveProc.IsNotValidation Then MainForm.LogScreenProcResultError(saveProc)
            deletedRow.SetField(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, saveProc.UserErrorMessage)
            deletedRow.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
            ' ErrorData is created on the first failure as an empty copy of the grid table's
            ' columns; DataTable.Clone copies the structure without rows.
            If screenFields.Grid.ErrorData Is Nothing Then screenFields.Grid.ErrorData = screenFields.Grid.Data.Clone()
            screenFields.Grid.ErrorData.ImportRow(deletedRow)
            screenFields.Grid.ErrorCount += 1
          Else
            screenFields.Grid.SuccessCount += 1
          End If
        Next
        For Each changedRow As DataRow In From row As DataRow In screenFields.Grid.Data Where row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) = True AndAlso row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) = False Select row
          ' Null check box values are sent as False through GetValueOrDefault, while the ID and
          ' lookup columns are passed as they are, nulls included.
          Dim saveProc As ProcResult = RENNONOR.DataLayer.WorkflowAction.Save(changedRow.Field(Of Integer?)(Silos.WorkflowAction.Fields.WORKFLOWACTIONID), changedRow.Field(Of String)(Silos.WorkflowAction.Fields.WORKFLOWACTIONNAME), changedRow.Field(Of Integer?)(Silos.WorkflowAction.Fields.WORKFLOWSTATUSID), changedRow.Field(Of Boolean?)(Silos.WorkflowAction.Fields.ISACTIVE).GetValueOrDefault(), changedRow.Field(Of Integer?)(Silos.WorkflowAction.Fields.ASSIGNTOTEAMROLEID), changedRow.Field(Of Integer?)(Silos.WorkflowAction.Fields.ASSIGNTOWORKFLOWSTATUSID), changedRow.Field(Of Integer?)(Silos.WorkflowAction.Fields.WORKFLOWTYPEID), changedRow.Field(Of Boolean?)(Silos.WorkflowAction.Fields.ISREVIEWERQUALITYREQ).GetValueOrDefault(), changedRow.Field(Of Boolean?)(Silos.WorkflowAction.Fields.ISSIGNERQUALITYREQ).GetValueOrDefault())
          If Not saveProc.Success Then
            If saveProc.IsNotValidation Then MainForm.LogScreenProcResultError(saveProc)
            changedRow.SetField(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, saveProc.UserErrorMessage)
            changedRow.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
            If screenFields.Grid.ErrorData Is Nothing Then screenFields.Grid.ErrorData = screenFields.Grid.Data.Clone()
            screenFields.Grid.ErrorData.ImportRow(changedRow)
            screenFields.Grid.ErrorCount += 1
          Else
            screenFields.Grid.SuccessCount += 1
          End If
        Next
      End If
      ' When the grid is not dirty, the counts are not reset, so the result comes from whatever
      ' counts the grid already holds.
      Return screenFields.Grid.IsSuccess
    End Function

  End Class
End Namespace
