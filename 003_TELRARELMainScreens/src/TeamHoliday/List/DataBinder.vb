Imports RalnoRo.WinForms.Controls.Grids
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TeamHoliday.List
  ''' <summary>
  ''' Loads the TeamHoliday grid and saves its edited rows, as the exchange rate sources list does.
  ''' </summary>
  Public Class DataBinder
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Configuration.Refresh reloads the filter lists while this is True, and clears it when the
    ''' screen aborts.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Sub New(ByVal configuration As Configuration)
      _cfg = configuration
    End Sub

    Public Sub Refresh_Grid()
      Dim screenFields As Fields = _cfg.Fields
      Try
        ' The list procedure takes the year and location filters and returns each holiday's year.
        With screenFields
          ' Each filter value is passed as the combo box holds it, which is Nothing after Clear.
          ' The returned item also becomes the grid cache that Grid_DATA.IsValid checks.
          Grid_DATA.CacheItem = RENNONOR.DataLayer.TeamHoliday_List.[Get](.HolidayYearFilterComboBox.SelectedValue, .LocationIDFilterComboBox.SelectedValue)
        End With
        ' A failed fetch throws to the handler below, which aborts the screen; the failed item
        ' stays in Grid_DATA.CacheItem.
        If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False)
        ' DataTable.Copy copies structure and rows, so the bookkeeping columns added next never
        ' alter the cached table.
        Dim data As DataTable = Grid_DATA.CacheItem.Data.Copy()
        ' The defaults mark every loaded row as valid, not deleted, unchanged and free of errors.
        data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
        data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
        ' Rows that failed to save come back with their error text, so the user can correct them.
        If screenFields.Grid.ErrorData IsNot Nothing Then
          For Each errorDataRow As DataRow In screenFields.Grid.ErrorData.Rows
            Dim gridRowID As Integer? = errorDataRow.Field(Of Integer?)(Fields.Grid_Columns.TeamHolidayID.ColumnName)
            ' Example: an error row with TeamHolidayID 12 overwrites loaded row 12 in place. A row
            ' with no ID, or with an ID that was not loaded, is inserted at the top. Copying
            ' ItemArray relies on ErrorData having these columns in the same order.
            Dim existing = If(gridRowID.HasValue, data.AsEnumerable.FirstOrDefault(Function(r) r.Field(Of Integer?)(Fields.Grid_Columns.TeamHolidayID.ColumnName) = gridRowID), Nothing)
            If existing IsNot Nothing Then
              existing.ItemArray = errorDataRow.ItemArray
            Else
              Dim newDataRow As DataRow = data.NewRow
              newDataRow.ItemArray = errorDataRow.ItemArray
              data.Rows.InsertAt(newDataRow, 0)
            End If
          Next
          ' While error rows are shown, the error button column is visible, new rows cannot be
          ' added and the grid counts as dirty.
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
          screenFields.Grid.IsInsertable = False
          screenFields.Grid.IsDirty = True
        Else
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          screenFields.Grid.IsInsertable = True
          screenFields.Grid.IsDirty = False
        End If
        ' ErrorData is used once, so the next refresh shows plain data unless new errors are set.
        screenFields.Grid.ErrorData = Nothing
        screenFields.Grid.RefreshGrid(data)
        ' Permissions are applied after binding so that the error button column's new design
        ' permission takes effect.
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
    ''' Sets the filters' first values; only check boxes are used as filters here.
    ''' </summary>
    Public Sub RefreshMainFilters()
      With _cfg.Fields
        ' Events are suppressed so that loading the lists and setting spawn values does not run
        ' the SelectedValueChanged handlers, which would clear the grid cache and hide the
        ' content.
        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
        FILTER_PANEL_DATA.HolidayYear_CACHEITEM = RENNONOR.DataLayer.CalendarYear.[Get]()
        If Not FILTER_PANEL_DATA.HolidayYear_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.HolidayYear_CACHEITEM)
        ' The year serves as both the stored value and the shown text, while locations store
        ' LOCATIONID and show LOCATIONNAME.
        .HolidayYearFilterComboBox.Initialize(FILTER_PANEL_DATA.HolidayYear_CACHEITEM.Data, Silos.CalendarYear.Fields.CALENDARYEAR, Silos.CalendarYear.Fields.CALENDARYEAR)
        FILTER_PANEL_DATA.LocationID_CACHEITEM = RENNONOR.DataLayer.Location.[Get]()
        If Not FILTER_PANEL_DATA.LocationID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.LocationID_CACHEITEM)
        .LocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LocationID_CACHEITEM.Data, Silos.Location.Fields.LOCATIONID, Silos.Location.Fields.LOCATIONNAME)
        ' A caller may open the list for a year and location.
        If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
          .HolidayYearFilterComboBox.SelectedValue = _cfg.SpawnParameters.HolidayYear
          .LocationIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.LocationID
        End If
        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
      End With
    End Sub

    ''' <summary>
    ''' Because this is always True, the combo box handlers always enable Filter, and Refresh never
    ''' hides content for invalid filters.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean
      ' All filters are optional.
      Return True
    End Function

  End Class
End Namespace

