Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports WFSC = RalnoRo.WinForms.Security

Namespace DBUser.List
  ''' <summary>
  ''' Loads the users grid and the filter panel combos of the users list.
  ''' </summary>
  Public Class DataBinder

#Region "Private Members"
    ''' <summary>
    ''' The owning screen configuration, read for Fields, SpawnParameters, IsInitialised and the
    ''' abort state.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
#End Region

#Region "Properties"
    ''' <summary>
    ''' When True, Configuration.Refresh reloads the filters; Refresh clears it only on its abort
    ''' path.
    ''' </summary>
    Public Property IsDirty As Boolean = False
#End Region

#Region "Constructor"
    Public Sub New(configuration As Configuration)
      _cfg = configuration
    End Sub
#End Region

#Region "Grid"
    ''' <summary>
    ''' The list leaves out system users; the filters pass straight to the data layer.
    ''' </summary>
    Public Sub Refresh_Grid()
      With _cfg.Fields
        Try
          ' The five filter values go to the data layer as they are, and the result is kept in
          ' Grid_DATA.CacheItem, which ShowScreen clears.
          Grid_DATA.CacheItem = RENNONOR.DataLayer.DBUser_List.Get(CStr(.DBSearchTextFilterTextBox.Value),
                                                                  .UserRoleIDFilterComboBox.SelectedValue,
                                                                  True,
                                                                  .FilterTaxAuthorityIDFilterComboBox.SelectedValue,
                                                                  .FilterTeamRoleIDFilterComboBox.SelectedValue,
                                                                  .IsCompositeActiveFilterCheckBox.IsChecked)

          ' A failed load becomes a ScreenDataException, caught below, which aborts the screen.
          If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)

          .Grid.ControlPermissions.RuntimePermissionType = WFSC.PermissionType.Visible

          Dim result As DataTable = Grid_DATA.CacheItem.Data

          ' Five bookkeeping columns are added with defaults, so every loaded row starts valid,
          ' not deleted, unchanged, unflagged and with empty error text.
          result.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
          result.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          result.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          result.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          result.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

          ' The list is read-only, so there are no save errors to merge back in.
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = WFSC.PermissionType.InvisibleAndDisabled
          .Grid.IsDirty = False
          .Grid.ErrorData = Nothing

          .Grid.RefreshGrid(result)

          ' Applied after RefreshGrid, so the Visible runtime permission set above takes effect.
          .Grid.ControlPermissions.ApplyPermissionType()

        Catch ex As ScreenDataException
          _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
          _cfg.SetAbortAndClose(ex)
        Finally
          ' Grid load failures are reported here, inside the binder, instead of being left to the
          ' caller.
          If _cfg.IsAbortAndClose Then
            My.Forms.MainForm.ScreenCriticalError(_cfg)
          End If
        End Try
      End With
    End Sub
#End Region

#Region "Filters"
    Public Sub RefreshMainFilters()

      With _cfg.Fields

        ' Events are suppressed while filters are cleared and the lists are bound, and turned back
        ' on before validation.
        WFSV.IsSuppressEvents = True

        ' Only a first load clears the filters; later reloads keep the user's choices while the
        ' lists are fetched again.
        If Not _cfg.IsInitialised Then
          .DBSearchTextFilterTextBox.Value = Nothing
          .UserRoleIDFilterComboBox.SelectedValue = Nothing
          .FilterTeamRoleIDFilterComboBox.SelectedValue = Nothing
          .FilterTaxAuthorityIDFilterComboBox.SelectedValue = Nothing
          .IsCompositeActiveFilterCheckBox.IsChecked = False
        End If

        ' Each list is fetched, checked and bound with its ID and name columns. A failure throws a
        ' ScreenDataException to the caller, Configuration.Refresh.
        FILTER_PANEL_DATA.UserRoleID_CACHEITEM = RENNONOR.DataLayer.DBUserRole.Get(True)
        If Not FILTER_PANEL_DATA.UserRoleID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.UserRoleID_CACHEITEM)
        .UserRoleIDFilterComboBox.Initialize(FILTER_PANEL_DATA.UserRoleID_CACHEITEM.Data, DAL.Silos.DBUserRole.Fields.USERROLEID, DAL.Silos.DBUserRole.Fields.USERROLENAME)
        ' The spawn role is applied after the combo is bound, on every call where a UserRoleID was
        ' given, not only the first.
        If _cfg.SpawnParameters.UserRoleID.HasValue Then .UserRoleIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.UserRoleID

        FILTER_PANEL_DATA.FilterTeamRoleID_CACHEITEM = RENNONOR.DataLayer.TeamRole.Get(Nothing, False, False)
        If Not FILTER_PANEL_DATA.FilterTeamRoleID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.FilterTeamRoleID_CACHEITEM)
        .FilterTeamRoleIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterTeamRoleID_CACHEITEM.Data, DAL.Silos.TeamRole.Fields.TEAMROLEID, DAL.Silos.TeamRole.Fields.TEAMROLENAME)

        FILTER_PANEL_DATA.FilterTaxAuthorityID_CACHEITEM = RENNONOR.DataLayer.TaxAuthority.Get(False, Nothing)
        If Not FILTER_PANEL_DATA.FilterTaxAuthorityID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.FilterTaxAuthorityID_CACHEITEM)
        .FilterTaxAuthorityIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterTaxAuthorityID_CACHEITEM.Data, DAL.Silos.TaxAuthority.Fields.TAXAUTHORITYID, DAL.Silos.TaxAuthority.Fields.TAXAUTHORITYNAME)

        ' A first load without spawn values lists only the active users.
        If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
          .IsCompositeActiveFilterCheckBox.IsChecked = True
        End If

        WFSV.IsSuppressEvents = False

        ' Example: a first load without spawn values ticks the active-only box above, so
        ' Filters_IsValid is True and the filter button shows.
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
    ''' At least one filter must be chosen; clearing the active-only box counts as a choice.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean
      ' Clears the validation label on each call and returns on the first filter that is set.
      ' Example: no search text, no combo choices and the box unticked fall through, set the
      ' message and return False, which makes Refresh hide the content.
      With _cfg.Fields
        .Filter_ValidationLabel.Caption = ""
        If .DBSearchTextFilterTextBox.Value IsNot Nothing Then Return True
        If .UserRoleIDFilterComboBox.SelectedValue.HasValue Then Return True
        If .FilterTeamRoleIDFilterComboBox.SelectedValue.HasValue Then Return True
        If .FilterTaxAuthorityIDFilterComboBox.SelectedValue.HasValue Then Return True
        If .IsCompositeActiveFilterCheckBox.IsChecked Then Return True
        .Filter_ValidationLabel.Caption = "Please select at least one filter"
        Return False
      End With
    End Function
#End Region

  End Class
End Namespace
