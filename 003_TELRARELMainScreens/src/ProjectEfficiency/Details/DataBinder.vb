' Loads the data behind a multi-tab efficiency screen. It fills the shared filter panel and each
' tab's filter combo boxes from data-layer lists, then fetches each tab's grid rows using those
' filter values and binds them. Every grid refresh follows the same path: fetch into a cache
' holder, abort on failure, append five bookkeeping columns, lay any rows held in the grid's
' ErrorData back over the fresh rows, set the error-button permission and dirty state, clear
' ErrorData, then rebind and apply permissions. The class keeps no data of its own beyond the
' configuration: controls come from its Fields, results go to module-level cache holders, and
' first-load behaviour depends on its initialisation flags and spawn parameters. The grid queries
' read whatever the combo boxes and pickers currently hold, so they see the values the filter
' refreshes last set.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common.Screens.ProjectEfficiency
Imports TELRAREL.Common.Screens.ProjectEfficiency.Details
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Base
Imports TELRAREL.Common.DAL.Silos

Namespace ProjectEfficiency.Details

 ''' <summary>
 ''' Each public method works on the controls reached through the configuration's Fields. The four
 ''' grid refreshes and the four tab filter refreshes report their own errors through
 ''' SetAbortAndClose. RefreshMainFilters has no Try block, so an exception it raises reaches its
 ''' caller.
 ''' </summary>
 Public Class DataBinder
  ' ############################################################################################

  Private ReadOnly _cfg As Configuration

  ''' <summary>
  ''' Starts False in the constructor and is not changed anywhere else in this class. The grids keep
  ''' separate IsDirty flags, which the refresh methods set.
  ''' </summary>
  Public Property IsDirty As Boolean

  ''' <summary>
  ''' Every method depends on the configuration passed here, both for its controls and for abort
  ''' handling, so it must not be Nothing.
  ''' </summary>
  Public Sub New(configuration As Configuration)
   ' Explicit reset. A new binder reports no unsaved changes until some other code sets the flag.
   IsDirty = False
   _cfg = configuration
  End Sub

  ' ############################################################################################

  Public Sub Refresh_ProjectEfficiency_ByTeamMemberGrid()
   ' The With block makes every leading-dot member below a control in the configuration's Fields.
   ' Bare "Fields." references name the column definitions directly instead.
   With _cfg.Fields
    Try

     ' The arguments are positional and must match the order of the data-layer Get. Each checkbox
     ' is read through .Value, so an unset checkbox throws here, and the general Catch turns that
     ' into an abort. The result is stored in the shared cache holder before it is checked.
     ProjectEfficiency_ByTeamMemberGrid_DATA.CacheItem = RENNONOR.DataLayer.ProjectEfficiency_ByTeamMemberList.Get(
     .IsNotCompleteFilterCheckBox.IsChecked.Value,
     .ProjectEfficiency_ByTeamMember_JobTitleGroupIDFilterComboBox.SelectedValue,
     .LocationIDFilterComboBox.SelectedValue,
     .OfficeIDFilterComboBox.SelectedValue,
     .OfficeID_ServiceLineIDFilterComboBox.SelectedValue,
     .ProjectEfficiency_ByTeamMember_ParentUserGroupIDFilterComboBox.SelectedValue,
     .TeamMemberUIDFilterComboBox.SelectedValue,
     .DateFromFilterDatePicker.Value,
     .DateToFilterDatePicker.Value,
     .IsCompleteFilterCheckBox.IsChecked.Value,
     .IsTeamMemberActiveFilterCheckBox.IsChecked.Value
     )

     ' A failed fetch becomes a ScreenDataException built from the cache item, so the first Catch
     ' can pass its message, parameter text and user message on to SetAbortAndClose.
     If ProjectEfficiency_ByTeamMemberGrid_DATA.CacheItem.Success = False Then
      Throw New ScreenDataException(ProjectEfficiency_ByTeamMemberGrid_DATA.CacheItem, False, False)
     End If

     ' The runtime permission is only stored here. It takes effect when ApplyPermissionType runs
     ' after the grid is rebound.
     .ProjectEfficiency_ByTeamMemberGrid.ControlPermissions.RuntimePermissionType = PermissionType.Allow

     ' The extra columns are added to the table that the cache item returns. The same table is
     ' then bound to the grid.
     Dim dt As DataTable = ProjectEfficiency_ByTeamMemberGrid_DATA.CacheItem.Data

     ' Bolt on additional columns - these all need to live on the DT that goes into the CheckRowBeforeDatabaseSave() function

     dt.Columns.Add(New DataColumn(Fields.ProjectEfficiency_ByTeamMemberGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
     ' When a column with a DefaultValue is added, every existing row receives that default. Rows
     ' made later with NewRow receive it too. So each fetched row starts valid, not deleted,
     ' unchanged, not in error, with empty error text.
     dt.Columns.Add(New DataColumn(Fields.ProjectEfficiency_ByTeamMemberGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
     dt.Columns.Add(New DataColumn(Fields.ProjectEfficiency_ByTeamMemberGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
     dt.Columns.Add(New DataColumn(Fields.ProjectEfficiency_ByTeamMemberGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
     dt.Columns.Add(New DataColumn(Fields.ProjectEfficiency_ByTeamMemberGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

     ' ErrorData holds rows carried over from before the refresh. Their ItemArray is copied whole
     ' onto rows of dt, so ErrorData must have the same columns in the same order as dt once the
     ' five extra columns exist. A longer array makes the assignment throw.
     If Not .ProjectEfficiency_ByTeamMemberGrid.ErrorData Is Nothing Then

      ' We try to superimpose the Error grid rows back onto the list data via the Error Data DataTable, only if they're still visible once a refresh has happened


      ' We will record any rows that have errors but can no longer be shown, so we can give the user a message


      Dim lst As List(Of String) = New List(Of String)

      ' Each carried-over row is matched to the fresh data by its TeamMemberUID key. There are
      ' three outcomes: the key is absent, the key is present but no longer fetched, or the key is
      ' found.
      For Each row As DataRow In .ProjectEfficiency_ByTeamMemberGrid.ErrorData.Rows
       ' Field(Of Integer?) gives Nothing for a DBNull cell, so an error row that was never saved
       ' arrives here with no key.
       Dim TeamMemberUID As Integer? = row.Field(Of Integer?)(Fields.ProjectEfficiency_ByTeamMemberGrid_Columns.TeamMemberUID.ColumnName)
       ' Keyed rows are looked up in the fresh data. Rows without a key cannot be matched, so they
       ' go to the Else branch and are always re-added.
       If TeamMemberUID IsNot Nothing Then
        ' The query is lazy, so both Any and rows(0) evaluate it again. If more than one fresh row
        ' carries the same key, only the first is overwritten.
        Dim rows = From row1 As DataRow In dt.Rows Where row1.Field(Of Integer?)(Fields.ProjectEfficiency_ByTeamMemberGrid_Columns.TeamMemberUID.ColumnName) = TeamMemberUID Select row1
        ' A keyed row that is missing from the new results cannot be shown. It is reported to the
        ' user instead of being silently dropped.
        If Not rows.Any Then
         ' the row can no longer be found
         Dim ErrorText As String = row.Field(Of String)(Fields.ProjectEfficiency_ByTeamMemberGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
         ' Builds one block of the user message. The error text is cut from its first asterisk
         ' onward. For example, key 42 with error text "Row 3 * Hours missing" gives
         ' "TeamMemberUID: 42", a line break, "* Hours missing", then a trailing line break.
         lst.Add(Fields.ProjectEfficiency_ByTeamMemberGrid_Columns.TeamMemberUID.ColumnName & ": " & TeamMemberUID & vbCrLf & ErrorText.Substring(ErrorText.IndexOf("*"c)) & vbCrLf & "")
        Else
         ' The fresh row keeps its position in the table. Its values are replaced with the
         ' carried-over row's values, so the user's unsaved edits and error flags reappear in
         ' place of the database values.
         Dim rownum As Integer = dt.Rows.IndexOf(rows(0))
         dt.Rows(rownum).ItemArray = row.ItemArray
        End If
       Else
        ' A new row takes the table's defaults and is then fully overwritten by the carried-over
        ' values.
        Dim newitem As DataRow = dt.NewRow
        newitem.ItemArray = row.ItemArray
        ' Each unkeyed row is inserted at the top, which pushes earlier inserts down. Unsaved rows
        ' A then B in ErrorData therefore appear as B, A above the fetched rows.
        dt.Rows.InsertAt(newitem, 0)
       End If
      Next

      ' All unmatched rows are reported together in a single message box, shown before the grid is
      ' rebound.
      If lst.Count > 0 Then
       MessageBoxHelper.ShowOK("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." & vbCrLf & vbCrLf & "Rows affected:" & vbCrLf & vbCrLf & String.Join(vbCrLf, lst.ToArray), False)
      End If

      ' The error button stays usable only if at least one carried-over row was laid back or
      ' inserted. With 3 error rows of which 1 is lost, 3 > 1 gives LimitedAllow. With 2 rows that
      ' are both lost, 2 > 2 fails and gives Disallow.
      If .ProjectEfficiency_ByTeamMemberGrid.ErrorData.Rows.Count > lst.Count Then
       ' This is set on the column definition itself, not on a control inside the With block.
       Fields.ProjectEfficiency_ByTeamMemberGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.LimitedAllow
      Else
       Fields.ProjectEfficiency_ByTeamMemberGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disallow
      End If

      ' The grid is marked dirty whenever carried-over error data existed, even when every one of
      ' its rows was lost.
      .ProjectEfficiency_ByTeamMemberGrid.IsDirty = True

     Else

      ' Without carried-over errors there is nothing for the error button to show, so it is
      ' disallowed and the grid starts clean.
      Fields.ProjectEfficiency_ByTeamMemberGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disallow
      .ProjectEfficiency_ByTeamMemberGrid.IsDirty = False

     End If

     ' Cleared only after the overlay, so the next refresh does not apply the same errors again.
     .ProjectEfficiency_ByTeamMemberGrid.ErrorData = Nothing

     ' The grid is rebound before permissions are applied, so the Allow set earlier and the
     ' error-button permission act on the new rows.
     .ProjectEfficiency_ByTeamMemberGrid.RefreshGrid(dt, Nothing)
     .ProjectEfficiency_ByTeamMemberGrid.ControlPermissions.ApplyPermissionType()

    Catch sde As ScreenDataException
     ' The ScreenDataException branch forwards the exception's own message, parameter text and
     ' user message. It also passes a hard-coded source path and the method name for the error
     ' record.
     _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectEfficiency\ProjectEfficiency.Details\DataBinder.vb", NameOf(Refresh_ProjectEfficiency_ByTeamMemberGrid))
    Catch ex As Exception
     ' Any other exception is recorded without user-facing text.
     _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectEfficiency\ProjectEfficiency.Details\DataBinder.vb", NameOf(Refresh_ProjectEfficiency_ByTeamMemberGrid))
    Finally
     ' The flag is tested in Finally, so ScreenDataException and other exceptions follow the same
     ' path after either Catch. The check also runs after a successful refresh, so a flag already
     ' set on the configuration still triggers ScreenCriticalError.
     If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
   End With
  End Sub

  Public Sub Refresh_ProjectEfficiency_ByClientGrid()
   ' Works the same way as the team member grid refresh, but the rows are keyed on ClientID and
   ' the query takes its own client, job title group and parent group filters.
   With _cfg.Fields
    Try

     ' The argument order differs from the other list queries, with the client filter first and
     ' the not-complete checkbox in the middle. It must follow this query's own signature.
     ProjectEfficiency_ByClientGrid_DATA.CacheItem = RENNONOR.DataLayer.ProjectEfficiency_ByClientList.Get(
     .ProjectEfficiency_ByClient_ClientIDFilterComboBox.SelectedValue,
     .ProjectEfficiency_ByClient_JobTitleGroupIDFilterComboBox.SelectedValue,
     .ProjectEfficiency_ByClient_ParentUserGroupIDFilterComboBox.SelectedValue,
     .TeamMemberUIDFilterComboBox.SelectedValue,
     .LocationIDFilterComboBox.SelectedValue,
     .OfficeIDFilterComboBox.SelectedValue,
     .OfficeID_ServiceLineIDFilterComboBox.SelectedValue,
     .IsNotCompleteFilterCheckBox.IsChecked.Value,
     .DateFromFilterDatePicker.Value,
     .DateToFilterDatePicker.Value,
     .IsCompleteFilterCheckBox.IsChecked.Value,
     .IsTeamMemberActiveFilterCheckBox.IsChecked.Value
     )

     If ProjectEfficiency_ByClientGrid_DATA.CacheItem.Success = False Then
      Throw New ScreenDataException(ProjectEfficiency_ByClientGrid_DATA.CacheItem, False, False)
     End If

     .ProjectEfficiency_ByClientGrid.ControlPermissions.RuntimePermissionType = PermissionType.Allow

     ' The extra columns are appended to the fetched table because the carried-over error rows are
     ' copied onto it with ItemArray, which needs the same column layout.
     Dim dt As DataTable = ProjectEfficiency_ByClientGrid_DATA.CacheItem.Data

     ' Bolt on additional columns - these all need to live on the DT that goes into the CheckRowBeforeDatabaseSave() function

     dt.Columns.Add(New DataColumn(Fields.ProjectEfficiency_ByClientGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
     dt.Columns.Add(New DataColumn(Fields.ProjectEfficiency_ByClientGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
     dt.Columns.Add(New DataColumn(Fields.ProjectEfficiency_ByClientGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
     dt.Columns.Add(New DataColumn(Fields.ProjectEfficiency_ByClientGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
     dt.Columns.Add(New DataColumn(Fields.ProjectEfficiency_ByClientGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

     If Not .ProjectEfficiency_ByClientGrid.ErrorData Is Nothing Then

      ' We try to superimpose the Error grid rows back onto the list data via the Error Data DataTable, only if they're still visible once a refresh has happened


      ' We will record any rows that have errors but can no longer be shown, so we can give the user a message


      Dim lst As List(Of String) = New List(Of String)

      For Each row As DataRow In .ProjectEfficiency_ByClientGrid.ErrorData.Rows
       ' The key is ClientID. Error rows with a client are matched against the fresh data, and
       ' rows without one are treated as new.
       Dim ClientID As Integer? = row.Field(Of Integer?)(Fields.ProjectEfficiency_ByClientGrid_Columns.ClientID.ColumnName)
       If ClientID IsNot Nothing Then
        ' Matches on ClientID. If several fresh rows share a client, only the first receives the
        ' error values.
        Dim rows = From row1 As DataRow In dt.Rows Where row1.Field(Of Integer?)(Fields.ProjectEfficiency_ByClientGrid_Columns.ClientID.ColumnName) = ClientID Select row1
        If Not rows.Any Then
         ' the row can no longer be found
         Dim ErrorText As String = row.Field(Of String)(Fields.ProjectEfficiency_ByClientGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
         lst.Add(Fields.ProjectEfficiency_ByClientGrid_Columns.ClientID.ColumnName & ": " & ClientID & vbCrLf & ErrorText.Substring(ErrorText.IndexOf("*"c)) & vbCrLf & "")
        Else
         ' The matched fresh row is overwritten in place, which keeps its position in the grid.
         Dim rownum As Integer = dt.Rows.IndexOf(rows(0))
         dt.Rows(rownum).ItemArray = row.ItemArray
        End If
       Else
        Dim newitem As DataRow = dt.NewRow
        newitem.ItemArray = row.ItemArray
        ' Unkeyed rows go to the top in reverse order of ErrorData.
        dt.Rows.InsertAt(newitem, 0)
       End If
      Next

      If lst.Count > 0 Then
       MessageBoxHelper.ShowOK("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." & vbCrLf & vbCrLf & "Rows affected:" & vbCrLf & vbCrLf & String.Join(vbCrLf, lst.ToArray), False)
      End If

      ' Same rule as the other grids: the error button is LimitedAllow only when at least one
      ' error row survived the refresh.
      If .ProjectEfficiency_ByClientGrid.ErrorData.Rows.Count > lst.Count Then
       Fields.ProjectEfficiency_ByClientGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.LimitedAllow
      Else
       Fields.ProjectEfficiency_ByClientGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disallow
      End If

      ' Dirty because restored or inserted error rows still hold unsaved values.
      .ProjectEfficiency_ByClientGrid.IsDirty = True

     Else

      Fields.ProjectEfficiency_ByClientGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disallow
      .ProjectEfficiency_ByClientGrid.IsDirty = False

     End If

     ' Cleared so the next refresh starts from fresh data only.
     .ProjectEfficiency_ByClientGrid.ErrorData = Nothing

     .ProjectEfficiency_ByClientGrid.RefreshGrid(dt, Nothing)
     .ProjectEfficiency_ByClientGrid.ControlPermissions.ApplyPermissionType()

    Catch sde As ScreenDataException
     _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectEfficiency\ProjectEfficiency.Details\DataBinder.vb", NameOf(Refresh_ProjectEfficiency_ByClientGrid))
    Catch ex As Exception
     _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectEfficiency\ProjectEfficiency.Details\DataBinder.vb", NameOf(Refresh_ProjectEfficiency_ByClientGrid))
    Finally
     ' Raises ScreenCriticalError whenever the configuration carries the abort flag, whether this
     ' call or an earlier one set it.
     If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
   End With
  End Sub

  Public Sub Refresh_ProjectEfficiency_ByProjectGrid()
   ' Same path as the other grid refreshes, keyed on ProjectID and filtered by this tab's client
   ' and project combos along with the shared panel.
   With _cfg.Fields
    Try

     ' The client combo comes first and the project combo in the middle. The project combo holds
     ' Nothing when no client is chosen, because the tab filter refresh clears it.
     ProjectEfficiency_ByProjectGrid_DATA.CacheItem = RENNONOR.DataLayer.ProjectEfficiency_ByProjectList.Get(
     .ProjectEfficiency_ByProject_ClientIDFilterComboBox.SelectedValue,
     .IsNotCompleteFilterCheckBox.IsChecked.Value,
     .LocationIDFilterComboBox.SelectedValue,
     .OfficeIDFilterComboBox.SelectedValue,
     .OfficeID_ServiceLineIDFilterComboBox.SelectedValue,
     .ProjectEfficiency_ByProject_ProjectIDFilterComboBox.SelectedValue,
     .TeamMemberUIDFilterComboBox.SelectedValue,
     .DateFromFilterDatePicker.Value,
     .DateToFilterDatePicker.Value,
     .IsCompleteFilterCheckBox.IsChecked.Value,
     .IsTeamMemberActiveFilterCheckBox.IsChecked.Value
     )

     If ProjectEfficiency_ByProjectGrid_DATA.CacheItem.Success = False Then
      Throw New ScreenDataException(ProjectEfficiency_ByProjectGrid_DATA.CacheItem, False, False)
     End If

     .ProjectEfficiency_ByProjectGrid.ControlPermissions.RuntimePermissionType = PermissionType.Allow

     ' The table that gets the bookkeeping columns.
     Dim dt As DataTable = ProjectEfficiency_ByProjectGrid_DATA.CacheItem.Data

     ' Bolt on additional columns - these all need to live on the DT that goes into the CheckRowBeforeDatabaseSave() function

     dt.Columns.Add(New DataColumn(Fields.ProjectEfficiency_ByProjectGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
     dt.Columns.Add(New DataColumn(Fields.ProjectEfficiency_ByProjectGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
     dt.Columns.Add(New DataColumn(Fields.ProjectEfficiency_ByProjectGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
     dt.Columns.Add(New DataColumn(Fields.ProjectEfficiency_ByProjectGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
     dt.Columns.Add(New DataColumn(Fields.ProjectEfficiency_ByProjectGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

     If Not .ProjectEfficiency_ByProjectGrid.ErrorData Is Nothing Then

      ' We try to superimpose the Error grid rows back onto the list data via the Error Data DataTable, only if they're still visible once a refresh has happened


      ' We will record any rows that have errors but can no longer be shown, so we can give the user a message


      Dim lst As List(Of String) = New List(Of String)

      For Each row As DataRow In .ProjectEfficiency_ByProjectGrid.ErrorData.Rows
       ' The key is ProjectID. A row lacking it is inserted as new rather than matched.
       Dim ProjectID As Integer? = row.Field(Of Integer?)(Fields.ProjectEfficiency_ByProjectGrid_Columns.ProjectID.ColumnName)
       If ProjectID IsNot Nothing Then
        Dim rows = From row1 As DataRow In dt.Rows Where row1.Field(Of Integer?)(Fields.ProjectEfficiency_ByProjectGrid_Columns.ProjectID.ColumnName) = ProjectID Select row1
        If Not rows.Any Then
         ' the row can no longer be found
         Dim ErrorText As String = row.Field(Of String)(Fields.ProjectEfficiency_ByProjectGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
         ' The message block for a project row that is gone, using the same asterisk cut of the
         ' error text as the other grids.
         lst.Add(Fields.ProjectEfficiency_ByProjectGrid_Columns.ProjectID.ColumnName & ": " & ProjectID & vbCrLf & ErrorText.Substring(ErrorText.IndexOf("*"c)) & vbCrLf & "")
        Else
         Dim rownum As Integer = dt.Rows.IndexOf(rows(0))
         ' The carried-over values replace the fetched ones for the matched project.
         dt.Rows(rownum).ItemArray = row.ItemArray
        End If
       Else
        Dim newitem As DataRow = dt.NewRow
        newitem.ItemArray = row.ItemArray
        ' Inserted at index 0, so unsaved rows lead the grid.
        dt.Rows.InsertAt(newitem, 0)
       End If
      Next

      If lst.Count > 0 Then
       MessageBoxHelper.ShowOK("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." & vbCrLf & vbCrLf & "Rows affected:" & vbCrLf & vbCrLf & String.Join(vbCrLf, lst.ToArray), False)
      End If

      ' Compares the total number of error rows with the lost ones, so the button is allowed as
      ' long as any error row is still visible.
      If .ProjectEfficiency_ByProjectGrid.ErrorData.Rows.Count > lst.Count Then
       Fields.ProjectEfficiency_ByProjectGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.LimitedAllow
      Else
       Fields.ProjectEfficiency_ByProjectGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disallow
      End If

      ' Dirty because restored error rows still hold unsaved values.
      .ProjectEfficiency_ByProjectGrid.IsDirty = True

     Else

      Fields.ProjectEfficiency_ByProjectGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disallow
      .ProjectEfficiency_ByProjectGrid.IsDirty = False

     End If

     ' Cleared after the overlay so the same errors are not applied on a later refresh.
     .ProjectEfficiency_ByProjectGrid.ErrorData = Nothing

     .ProjectEfficiency_ByProjectGrid.RefreshGrid(dt, Nothing)
     .ProjectEfficiency_ByProjectGrid.ControlPermissions.ApplyPermissionType()

    Catch sde As ScreenDataException
     _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectEfficiency\ProjectEfficiency.Details\DataBinder.vb", NameOf(Refresh_ProjectEfficiency_ByProjectGrid))
    Catch ex As Exception
     _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectEfficiency\ProjectEfficiency.Details\DataBinder.vb", NameOf(Refresh_ProjectEfficiency_ByProjectGrid))
    Finally
     ' Same Finally check as the other refreshes.
     If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
   End With
  End Sub

  Public Sub Refresh_ProjectEfficiencyGrid()
   ' Same path as the other grid refreshes, keyed on ProjectEfficiencyID. It also filters by team
   ' role, client and project from this tab.
   With _cfg.Fields
    Try

     ' The project combo is read before the client combo here. That matches this query's parameter
     ' order, not the order in which the tab loads the combos.
     ProjectEfficiencyGrid_DATA.CacheItem = RENNONOR.DataLayer.ProjectEfficiency_List.Get(
     .IsNotCompleteFilterCheckBox.IsChecked.Value,
     .ProjectEfficiency_ProjectIDFilterComboBox.SelectedValue,
     .TeamMemberUIDFilterComboBox.SelectedValue,
     .ProjectEfficiency_TeamRoleIDFilterComboBox.SelectedValue,
     .ProjectEfficiency_ClientIDFilterComboBox.SelectedValue,
     .LocationIDFilterComboBox.SelectedValue,
     .OfficeIDFilterComboBox.SelectedValue,
     .OfficeID_ServiceLineIDFilterComboBox.SelectedValue,
     .DateFromFilterDatePicker.Value,
     .DateToFilterDatePicker.Value,
     .IsCompleteFilterCheckBox.IsChecked.Value,
     .IsTeamMemberActiveFilterCheckBox.IsChecked.Value
     )

     If ProjectEfficiencyGrid_DATA.CacheItem.Success = False Then
      Throw New ScreenDataException(ProjectEfficiencyGrid_DATA.CacheItem, False, False)
     End If

     .ProjectEfficiencyGrid.ControlPermissions.RuntimePermissionType = PermissionType.Allow

     ' The table that receives the bookkeeping columns.
     Dim dt As DataTable = ProjectEfficiencyGrid_DATA.CacheItem.Data

     ' Bolt on additional columns - these all need to live on the DT that goes into the CheckRowBeforeDatabaseSave() function

     dt.Columns.Add(New DataColumn(Fields.ProjectEfficiencyGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
     dt.Columns.Add(New DataColumn(Fields.ProjectEfficiencyGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
     dt.Columns.Add(New DataColumn(Fields.ProjectEfficiencyGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
     dt.Columns.Add(New DataColumn(Fields.ProjectEfficiencyGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
     dt.Columns.Add(New DataColumn(Fields.ProjectEfficiencyGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

     If Not .ProjectEfficiencyGrid.ErrorData Is Nothing Then

      ' We try to superimpose the Error grid rows back onto the list data via the Error Data DataTable, only if they're still visible once a refresh has happened


      ' We will record any rows that have errors but can no longer be shown, so we can give the user a message


      Dim lst As List(Of String) = New List(Of String)

      For Each row As DataRow In .ProjectEfficiencyGrid.ErrorData.Rows
       ' The key is ProjectEfficiencyID. Error rows that have no saved ID are treated as new.
       Dim ProjectEfficiencyID As Integer? = row.Field(Of Integer?)(Fields.ProjectEfficiencyGrid_Columns.ProjectEfficiencyID.ColumnName)
       If ProjectEfficiencyID IsNot Nothing Then
        ' The first fresh row with the same ID takes the carried-over values.
        Dim rows = From row1 As DataRow In dt.Rows Where row1.Field(Of Integer?)(Fields.ProjectEfficiencyGrid_Columns.ProjectEfficiencyID.ColumnName) = ProjectEfficiencyID Select row1
        If Not rows.Any Then
         ' the row can no longer be found
         Dim ErrorText As String = row.Field(Of String)(Fields.ProjectEfficiencyGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
         ' Lists the lost row by ID together with its error text from the first asterisk.
         lst.Add(Fields.ProjectEfficiencyGrid_Columns.ProjectEfficiencyID.ColumnName & ": " & ProjectEfficiencyID & vbCrLf & ErrorText.Substring(ErrorText.IndexOf("*"c)) & vbCrLf & "")
        Else
         Dim rownum As Integer = dt.Rows.IndexOf(rows(0))
         ' Values are overwritten in place, so the row's position in the grid does not change.
         dt.Rows(rownum).ItemArray = row.ItemArray
        End If
       Else
        Dim newitem As DataRow = dt.NewRow
        newitem.ItemArray = row.ItemArray
        ' Unsaved rows are put at the top.
        dt.Rows.InsertAt(newitem, 0)
       End If
      Next

      If lst.Count > 0 Then
       MessageBoxHelper.ShowOK("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." & vbCrLf & vbCrLf & "Rows affected:" & vbCrLf & vbCrLf & String.Join(vbCrLf, lst.ToArray), False)
      End If

      ' LimitedAllow only when fewer rows were lost than were carried over.
      If .ProjectEfficiencyGrid.ErrorData.Rows.Count > lst.Count Then
       Fields.ProjectEfficiencyGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.LimitedAllow
      Else
       Fields.ProjectEfficiencyGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disallow
      End If

      ' Dirty because carried-over rows still hold unsaved values.
      .ProjectEfficiencyGrid.IsDirty = True

     Else

      Fields.ProjectEfficiencyGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disallow
      .ProjectEfficiencyGrid.IsDirty = False

     End If

     ' Cleared so that only a new failed save can bring error rows back.
     .ProjectEfficiencyGrid.ErrorData = Nothing

     .ProjectEfficiencyGrid.RefreshGrid(dt, Nothing)
     .ProjectEfficiencyGrid.ControlPermissions.ApplyPermissionType()

    Catch sde As ScreenDataException
     _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectEfficiency\ProjectEfficiency.Details\DataBinder.vb", NameOf(Refresh_ProjectEfficiencyGrid))
    Catch ex As Exception
     _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectEfficiency\ProjectEfficiency.Details\DataBinder.vb", NameOf(Refresh_ProjectEfficiencyGrid))
    Finally
     ' Same Finally check as the other refreshes.
     If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
   End With
  End Sub

  Public Sub RefreshMainFilters()
   ' Resets the panel on first load, then applies any spawn values, then loads the combo lists.
   ' Nothing here catches ScreenDataException, so a failed list load goes to the caller. The
   ' suppress flag is raised for the whole body.
   With _cfg.Fields
    ' Raised before any control value changes and lowered only after the last combo is loaded.
    WFSV.IsSuppressEvents = True

    ' On first load every shared filter is cleared, and the checkboxes are unchecked, before spawn
    ' values are considered.
    If Not _cfg.IsInitialised Then
     .DateFromFilterDatePicker.Value = Nothing
     .DateToFilterDatePicker.Value = Nothing
     .IsCompleteFilterCheckBox.IsChecked = False
     .IsNotCompleteFilterCheckBox.IsChecked = False
     .TeamMemberUIDFilterComboBox.SelectedValue = Nothing
     .LocationIDFilterComboBox.SelectedValue = Nothing
     .OfficeID_ServiceLineIDFilterComboBox.SelectedValue = Nothing
     .OfficeIDFilterComboBox.SelectedValue = Nothing
     .IsTeamMemberActiveFilterCheckBox.IsChecked = False
    End If
    ' See if we have any starting values passed via spawn command. If so, they supersede initialisation values
    If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
     ' A spawn call overrides the cleared dates with the passed range. On later refreshes the
     ' dates are left as the user set them.
     .DateFromFilterDatePicker.Value = _cfg.SpawnParameters.DateFrom
    End If
    If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
     ' The end date comes from the spawn parameters under the same condition as the start date.
     .DateToFilterDatePicker.Value = _cfg.SpawnParameters.DateTo
    End If
    If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
     ' Repeats the reset above. With a spawn call the box also stays unchecked, because it is
     ' never taken from the spawn parameters.
     .IsCompleteFilterCheckBox.IsChecked = False
    End If
    If Not _cfg.IsInitialised Then
     If Not _cfg.SpawnParameters.HasSpawnCallValue Then
      ' Without a spawn call the not-complete box stays unchecked.
      .IsNotCompleteFilterCheckBox.IsChecked = False
     End If
     If _cfg.SpawnParameters.HasSpawnCallValue Then
      ' With a spawn call the not-complete box takes the spawned value.
      .IsNotCompleteFilterCheckBox.IsChecked = _cfg.SpawnParameters.IsNotComplete
     End If
    End If

    ' The team member list is loaded without restrictions on every call, not only on first load.
    FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(Nothing, Nothing, False)
    ' A failed load throws at once and leaves the remaining combos unloaded.
    If FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM.Success = False Then Throw New ScreenDataException(FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM, False, False)
    ' The spawned team member is set only after this list has been loaded into the combo.
    .TeamMemberUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.TeamMemberUID_CACHEITEM.Data, DAL.Silos.DBUser_SimpleList.Fields.DBUSERID, DAL.Silos.DBUser_SimpleList.Fields.DISPLAYNAME)
    If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
     ' Spawn selection applies on first load only. Later calls keep the current selection.
     .TeamMemberUIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.TeamMemberUID
    End If

    ' The location list is loaded on every call.
    FILTER_PANEL_DATA.LocationID_CACHEITEM = RENNONOR.DataLayer.Location.Get(False, Nothing)
    If FILTER_PANEL_DATA.LocationID_CACHEITEM.Success = False Then Throw New ScreenDataException(FILTER_PANEL_DATA.LocationID_CACHEITEM, False, False)
    .LocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LocationID_CACHEITEM.Data, DAL.Silos.Location.Fields.LOCATIONID, DAL.Silos.Location.Fields.LOCATIONNAME)
    If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
     ' Spawned location, applied on first load only.
     .LocationIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.LocationID
    End If

    ' Service lines must be loaded, and a spawned one selected, before offices, because the office
    ' query reads the service line selection.
    FILTER_PANEL_DATA.OfficeID_ServiceLineID_CACHEITEM = RENNONOR.DataLayer.ServiceLine.Get(True)
    If FILTER_PANEL_DATA.OfficeID_ServiceLineID_CACHEITEM.Success = False Then Throw New ScreenDataException(FILTER_PANEL_DATA.OfficeID_ServiceLineID_CACHEITEM, False, False)
    .OfficeID_ServiceLineIDFilterComboBox.Initialize(FILTER_PANEL_DATA.OfficeID_ServiceLineID_CACHEITEM.Data, DAL.Silos.ServiceLine.Fields.SERVICELINEID, DAL.Silos.ServiceLine.Fields.SERVICELINENAME)
    If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
     ' Set before the office query below, so a spawned service line narrows the office list.
     .OfficeID_ServiceLineIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.OfficeID_ServiceLineID
    End If

    If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
     ' The first load without a spawn call turns the active-only box on. With a spawn call it
     ' stays off from the reset above.
     .IsTeamMemberActiveFilterCheckBox.IsChecked = True
    End If

    ' The office list depends on the currently selected service line. Nothing selected passes
    ' Nothing to the query.
    FILTER_PANEL_DATA.OfficeID_CACHEITEM = RENNONOR.DataLayer.Office_SimpleList.Get(.OfficeID_ServiceLineIDFilterComboBox.SelectedValue)
    If FILTER_PANEL_DATA.OfficeID_CACHEITEM.Success = False Then Throw New ScreenDataException(FILTER_PANEL_DATA.OfficeID_CACHEITEM, False, False)
    .OfficeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.OfficeID_CACHEITEM.Data, DAL.Silos.Office_SimpleList.Fields.OFFICEID, DAL.Silos.Office_SimpleList.Fields.OFFICENAME)
    If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
     ' The spawned office must belong to the service line chosen above to be among the loaded
     ' items.
     .OfficeIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.OfficeID
    End If

    ' Lowered before the validity check, which writes the validation label.
    WFSV.IsSuppressEvents = False

    ' Uses the configuration's DataBinder. The filter button is enabled only when the dates are
    ' within range and at least one filter is set.
    If _cfg.DataBinder.Filters_IsValid Then
     .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
    Else
     .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disallow
    End If
   End With
  End Sub

  Public Sub RefreshTabFilters_ProjectEfficiency_ByTeamMemberTab()
   ' On first load this clears every tab's filter combo, not only this tab's, then loads this
   ' tab's two lists. Errors go through SetAbortAndClose.
   Try
    With _cfg.Fields

     ' The selections of all four tabs are cleared together here, so the other tab refreshes do
     ' not repeat this reset.
     If Not _cfg.IsInitialised Then
      .ProjectEfficiency_ByTeamMember_JobTitleGroupIDFilterComboBox.SelectedValue = Nothing
      .ProjectEfficiency_ByTeamMember_ParentUserGroupIDFilterComboBox.SelectedValue = Nothing
      .ProjectEfficiency_ByClient_ClientIDFilterComboBox.SelectedValue = Nothing
      .ProjectEfficiency_ByClient_JobTitleGroupIDFilterComboBox.SelectedValue = Nothing
      .ProjectEfficiency_ByClient_ParentUserGroupIDFilterComboBox.SelectedValue = Nothing
      .ProjectEfficiency_ByProject_ClientIDFilterComboBox.SelectedValue = Nothing
      .ProjectEfficiency_ByProject_ProjectIDFilterComboBox.SelectedValue = Nothing
      .ProjectEfficiency_ClientIDFilterComboBox.SelectedValue = Nothing
      .ProjectEfficiency_ProjectIDFilterComboBox.SelectedValue = Nothing
      .ProjectEfficiency_TeamRoleIDFilterComboBox.SelectedValue = Nothing
     End If

     ' -------------------------------------------------------------------------------------------------------------------------------------

     TAB_PROJECTEFFICIENCY_BYTEAMMEMBER_FILTER_DATA.JobTitleGroupID_CACHEITEM = RENNONOR.DataLayer.JobTitleGroup.Get()
     ' The job title groups are unfiltered and loaded into this tab's own cache holder.
     If TAB_PROJECTEFFICIENCY_BYTEAMMEMBER_FILTER_DATA.JobTitleGroupID_CACHEITEM.Success = False Then Throw New ScreenDataException(TAB_PROJECTEFFICIENCY_BYTEAMMEMBER_FILTER_DATA.JobTitleGroupID_CACHEITEM, False, False)
     ' Suppression covers only the Initialize call and is lowered right after it.
     WFSV.IsSuppressEvents = True
     .ProjectEfficiency_ByTeamMember_JobTitleGroupIDFilterComboBox.Initialize(TAB_PROJECTEFFICIENCY_BYTEAMMEMBER_FILTER_DATA.JobTitleGroupID_CACHEITEM.Data, DAL.Silos.JobTitleGroup.Fields.JOBTITLEGROUPID, DAL.Silos.JobTitleGroup.Fields.JOBTITLEGROUPNAME)
     WFSV.IsSuppressEvents = False

     TAB_PROJECTEFFICIENCY_BYTEAMMEMBER_FILTER_DATA.ParentUserGroupID_CACHEITEM = RENNONOR.DataLayer.ParentUserGroup.Get()
     ' The parent groups are loaded the same way as the job title groups.
     If TAB_PROJECTEFFICIENCY_BYTEAMMEMBER_FILTER_DATA.ParentUserGroupID_CACHEITEM.Success = False Then Throw New ScreenDataException(TAB_PROJECTEFFICIENCY_BYTEAMMEMBER_FILTER_DATA.ParentUserGroupID_CACHEITEM, False, False)
     WFSV.IsSuppressEvents = True
     .ProjectEfficiency_ByTeamMember_ParentUserGroupIDFilterComboBox.Initialize(TAB_PROJECTEFFICIENCY_BYTEAMMEMBER_FILTER_DATA.ParentUserGroupID_CACHEITEM.Data, DAL.Silos.ParentUserGroup.Fields.PARENTUSERGROUPID, DAL.Silos.ParentUserGroup.Fields.PARENTUSERGROUPNAME)
     WFSV.IsSuppressEvents = False

    End With
   Catch sde As ScreenDataException
    _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectEfficiency\ProjectEfficiency.Details\DataBinder.vb", NameOf(RefreshTabFilters_ProjectEfficiency_ByTeamMemberTab))
   Catch ex As Exception
    _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectEfficiency\ProjectEfficiency.Details\DataBinder.vb", NameOf(RefreshTabFilters_ProjectEfficiency_ByTeamMemberTab))
   Finally
    ' Same Finally check as the grid refreshes.
    If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
   End Try
  End Sub

  Public Sub RefreshTabFilters_ProjectEfficiency_ByClientTab()
   Try
    ' Loads the job title group and parent group lists for this tab, then a client list narrowed
    ' by the shared panel's current values.
    With _cfg.Fields

     ' -------------------------------------------------------------------------------------------------------------------------------------

     TAB_PROJECTEFFICIENCY_BYCLIENT_FILTER_DATA.JobTitleGroupID_CACHEITEM = RENNONOR.DataLayer.JobTitleGroup.Get()
     ' The same job title group source as the team member tab, stored in this tab's own holder.
     If TAB_PROJECTEFFICIENCY_BYCLIENT_FILTER_DATA.JobTitleGroupID_CACHEITEM.Success = False Then Throw New ScreenDataException(TAB_PROJECTEFFICIENCY_BYCLIENT_FILTER_DATA.JobTitleGroupID_CACHEITEM, False, False)
     WFSV.IsSuppressEvents = True
     .ProjectEfficiency_ByClient_JobTitleGroupIDFilterComboBox.Initialize(TAB_PROJECTEFFICIENCY_BYCLIENT_FILTER_DATA.JobTitleGroupID_CACHEITEM.Data, DAL.Silos.JobTitleGroup.Fields.JOBTITLEGROUPID, DAL.Silos.JobTitleGroup.Fields.JOBTITLEGROUPNAME)
     WFSV.IsSuppressEvents = False

     TAB_PROJECTEFFICIENCY_BYCLIENT_FILTER_DATA.ParentUserGroupID_CACHEITEM = RENNONOR.DataLayer.ParentUserGroup.Get()
     If TAB_PROJECTEFFICIENCY_BYCLIENT_FILTER_DATA.ParentUserGroupID_CACHEITEM.Success = False Then Throw New ScreenDataException(TAB_PROJECTEFFICIENCY_BYCLIENT_FILTER_DATA.ParentUserGroupID_CACHEITEM, False, False)
     WFSV.IsSuppressEvents = True
     .ProjectEfficiency_ByClient_ParentUserGroupIDFilterComboBox.Initialize(TAB_PROJECTEFFICIENCY_BYCLIENT_FILTER_DATA.ParentUserGroupID_CACHEITEM.Data, DAL.Silos.ParentUserGroup.Fields.PARENTUSERGROUPID, DAL.Silos.ParentUserGroup.Fields.PARENTUSERGROUPNAME)
     WFSV.IsSuppressEvents = False

     ' The client list depends on the panel's not-complete, location, office, service line and
     ' team member values. It must be reloaded after those change.
     TAB_PROJECTEFFICIENCY_BYCLIENT_FILTER_DATA.ClientID_CACHEITEM = RENNONOR.DataLayer.Client_ProjectEfficienyList.Get(.IsNotCompleteFilterCheckBox.IsChecked.Value, .LocationIDFilterComboBox.SelectedValue, .OfficeIDFilterComboBox.SelectedValue, .OfficeID_ServiceLineIDFilterComboBox.SelectedValue, .TeamMemberUIDFilterComboBox.SelectedValue)
     ' A failed client load aborts the screen.
     If TAB_PROJECTEFFICIENCY_BYCLIENT_FILTER_DATA.ClientID_CACHEITEM.Success = False Then Throw New ScreenDataException(TAB_PROJECTEFFICIENCY_BYCLIENT_FILTER_DATA.ClientID_CACHEITEM, False, False)
     WFSV.IsSuppressEvents = True
     .ProjectEfficiency_ByClient_ClientIDFilterComboBox.Initialize(TAB_PROJECTEFFICIENCY_BYCLIENT_FILTER_DATA.ClientID_CACHEITEM.Data, DAL.Silos.Client_ProjectEfficienyList.Fields.CLIENTID, DAL.Silos.Client_ProjectEfficienyList.Fields.CLIENTFULLNAME)
     WFSV.IsSuppressEvents = False

    End With
   Catch sde As ScreenDataException
    _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectEfficiency\ProjectEfficiency.Details\DataBinder.vb", NameOf(RefreshTabFilters_ProjectEfficiency_ByClientTab))
   Catch ex As Exception
    _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectEfficiency\ProjectEfficiency.Details\DataBinder.vb", NameOf(RefreshTabFilters_ProjectEfficiency_ByClientTab))
   Finally
    ' Same Finally check as the grid refreshes.
    If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
   End Try
  End Sub

  Public Sub RefreshTabFilters_ProjectEfficiency_ByProjectTab()
   Try
    ' Loads the clients, applies a spawned client on first use of the tab, then loads the projects
    ' of the chosen client or clears the project combo.
    With _cfg.Fields

     ' -------------------------------------------------------------------------------------------------------------------------------------

     TAB_PROJECTEFFICIENCY_BYPROJECT_FILTER_DATA.ClientID_CACHEITEM = RENNONOR.DataLayer.Client_ProjectEfficienyList.Get(.IsNotCompleteFilterCheckBox.IsChecked.Value, .LocationIDFilterComboBox.SelectedValue, .OfficeIDFilterComboBox.SelectedValue, .OfficeID_ServiceLineIDFilterComboBox.SelectedValue, .TeamMemberUIDFilterComboBox.SelectedValue)
     If TAB_PROJECTEFFICIENCY_BYPROJECT_FILTER_DATA.ClientID_CACHEITEM.Success = False Then Throw New ScreenDataException(TAB_PROJECTEFFICIENCY_BYPROJECT_FILTER_DATA.ClientID_CACHEITEM, False, False)
     WFSV.IsSuppressEvents = True
     .ProjectEfficiency_ByProject_ClientIDFilterComboBox.Initialize(TAB_PROJECTEFFICIENCY_BYPROJECT_FILTER_DATA.ClientID_CACHEITEM.Data, DAL.Silos.Client_ProjectEfficienyList.Fields.CLIENTID, DAL.Silos.Client_ProjectEfficienyList.Fields.CLIENTFULLNAME)
     WFSV.IsSuppressEvents = False
     ' See if we have any starting values passed via spawn command. If so, they supersede initialisation values
     If _cfg.SpawnParameters.ProjectEfficiency_ByProject_ClientID IsNot Nothing AndAlso Not _cfg.ProjectEfficiency_ByProjectTab_IsInitialised Then
      .ProjectEfficiency_ByProject_ClientIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ProjectEfficiency_ByProject_ClientID
     End If

     ' The project list depends on the client. With a client chosen, that client's projects are
     ' loaded and the project combo is fully allowed.
     If .ProjectEfficiency_ByProject_ClientIDFilterComboBox.SelectedValue IsNot Nothing Then
      TAB_PROJECTEFFICIENCY_BYPROJECT_FILTER_DATA.ProjectID_CACHEITEM = RENNONOR.DataLayer.Project_SimpleList.Get(Nothing, .ProjectEfficiency_ByProject_ClientIDFilterComboBox.SelectedValue, False, False)
      If TAB_PROJECTEFFICIENCY_BYPROJECT_FILTER_DATA.ProjectID_CACHEITEM.Success = False Then Throw New ScreenDataException(TAB_PROJECTEFFICIENCY_BYPROJECT_FILTER_DATA.ProjectID_CACHEITEM, False, False)
      WFSV.IsSuppressEvents = True
      .ProjectEfficiency_ByProject_ProjectIDFilterComboBox.Initialize(TAB_PROJECTEFFICIENCY_BYPROJECT_FILTER_DATA.ProjectID_CACHEITEM.Data, DAL.Silos.Project_SimpleList.Fields.PROJECTID, DAL.Silos.Project_SimpleList.Fields.PROJECTFULLNAME)
      WFSV.IsSuppressEvents = False
      .ProjectEfficiency_ByProject_ProjectIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Allow
     Else
      .ProjectEfficiency_ByProject_ProjectIDFilterComboBox.SelectedValue = Nothing
      ' With no client, the project selection is cleared and the combo is only partly allowed, so
      ' the grid query receives Nothing for the project.
      .ProjectEfficiency_ByProject_ProjectIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.LimitedAllow
     End If

    End With
   Catch sde As ScreenDataException
    _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectEfficiency\ProjectEfficiency.Details\DataBinder.vb", NameOf(RefreshTabFilters_ProjectEfficiency_ByProjectTab))
   Catch ex As Exception
    _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectEfficiency\ProjectEfficiency.Details\DataBinder.vb", NameOf(RefreshTabFilters_ProjectEfficiency_ByProjectTab))
   Finally
    ' Same Finally check as the grid refreshes.
    If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
   End Try
  End Sub

  Public Sub RefreshTabFilters_ProjectEfficiencyTab()
   Try
    ' Loads the team roles and clients with spawn overrides, then the projects for the chosen
    ' client, then a spawned project.
    With _cfg.Fields

     ' The team roles load unfiltered.
     TAB_PROJECTEFFICIENCY_FILTER_DATA.TeamRoleID_CACHEITEM = RENNONOR.DataLayer.TeamRole.Get(Nothing, False, False)
     If TAB_PROJECTEFFICIENCY_FILTER_DATA.TeamRoleID_CACHEITEM.Success = False Then Throw New ScreenDataException(TAB_PROJECTEFFICIENCY_FILTER_DATA.TeamRoleID_CACHEITEM, False, False)
     WFSV.IsSuppressEvents = True
     .ProjectEfficiency_TeamRoleIDFilterComboBox.Initialize(TAB_PROJECTEFFICIENCY_FILTER_DATA.TeamRoleID_CACHEITEM.Data, DAL.Silos.TeamRole.Fields.TEAMROLEID, DAL.Silos.TeamRole.Fields.TEAMROLENAME)
     WFSV.IsSuppressEvents = False
     ' See if we have any starting values passed via spawn command. If so, they supersede initialisation values
     If _cfg.SpawnParameters.ProjectEfficiency_TeamRoleID IsNot Nothing AndAlso Not _cfg.ProjectEfficiencyTab_IsInitialised Then
      .ProjectEfficiency_TeamRoleIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ProjectEfficiency_TeamRoleID
     End If


     ' The client list uses the same panel filters as the other tabs.
     TAB_PROJECTEFFICIENCY_FILTER_DATA.ClientID_CACHEITEM = RENNONOR.DataLayer.Client_ProjectEfficienyList.Get(.IsNotCompleteFilterCheckBox.IsChecked.Value, .LocationIDFilterComboBox.SelectedValue, .OfficeIDFilterComboBox.SelectedValue, .OfficeID_ServiceLineIDFilterComboBox.SelectedValue, .TeamMemberUIDFilterComboBox.SelectedValue)
     If TAB_PROJECTEFFICIENCY_FILTER_DATA.ClientID_CACHEITEM.Success = False Then Throw New ScreenDataException(TAB_PROJECTEFFICIENCY_FILTER_DATA.ClientID_CACHEITEM, False, False)
     WFSV.IsSuppressEvents = True
     .ProjectEfficiency_ClientIDFilterComboBox.Initialize(TAB_PROJECTEFFICIENCY_FILTER_DATA.ClientID_CACHEITEM.Data, DAL.Silos.Client_ProjectEfficienyList.Fields.CLIENTID, DAL.Silos.Client_ProjectEfficienyList.Fields.CLIENTFULLNAME)
     WFSV.IsSuppressEvents = False
     ' See if we have any starting values passed via spawn command. If so, they supersede initialisation values
     If _cfg.SpawnParameters.ProjectEfficiency_ClientID IsNot Nothing AndAlso Not _cfg.ProjectEfficiencyTab_IsInitialised Then
      .ProjectEfficiency_ClientIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ProjectEfficiency_ClientID
     End If

     ' Projects are loaded only for a chosen client. Otherwise the project is cleared and the
     ' combo limited.
     If .ProjectEfficiency_ClientIDFilterComboBox.SelectedValue IsNot Nothing Then
      TAB_PROJECTEFFICIENCY_FILTER_DATA.ProjectID_CACHEITEM = RENNONOR.DataLayer.Project_SimpleList.Get(Nothing, .ProjectEfficiency_ClientIDFilterComboBox.SelectedValue, False, False)
      If TAB_PROJECTEFFICIENCY_FILTER_DATA.ProjectID_CACHEITEM.Success = False Then Throw New ScreenDataException(TAB_PROJECTEFFICIENCY_FILTER_DATA.ProjectID_CACHEITEM, False, False)
      WFSV.IsSuppressEvents = True
      .ProjectEfficiency_ProjectIDFilterComboBox.Initialize(TAB_PROJECTEFFICIENCY_FILTER_DATA.ProjectID_CACHEITEM.Data, DAL.Silos.Project_SimpleList.Fields.PROJECTID, DAL.Silos.Project_SimpleList.Fields.PROJECTFULLNAME)
      WFSV.IsSuppressEvents = False
      .ProjectEfficiency_ProjectIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Allow
     Else
      .ProjectEfficiency_ProjectIDFilterComboBox.SelectedValue = Nothing
      .ProjectEfficiency_ProjectIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.LimitedAllow
     End If

     ' The spawned project is applied after the project list has loaded, and only when a client is
     ' selected, so it is never set into an empty combo.
     If .ProjectEfficiency_ClientIDFilterComboBox.SelectedValue IsNot Nothing AndAlso _cfg.SpawnParameters.ProjectEfficiency_ProjectID IsNot Nothing AndAlso Not _cfg.ProjectEfficiencyTab_IsInitialised Then
      .ProjectEfficiency_ProjectIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ProjectEfficiency_ProjectID
     End If

    End With
   Catch sde As ScreenDataException
    _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectEfficiency\ProjectEfficiency.Details\DataBinder.vb", NameOf(RefreshTabFilters_ProjectEfficiencyTab))
   Catch ex As Exception
    _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectEfficiency\ProjectEfficiency.Details\DataBinder.vb", NameOf(RefreshTabFilters_ProjectEfficiencyTab))
   Finally
    ' Same Finally check as the grid refreshes.
    If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
   End Try
  End Sub

  Public Function Filters_IsValid() As Boolean
   ' Both dates must lie within their pickers' Min and Max. After that, at least one filter must
   ' be set, which also updates the validation label.
   With _cfg.Fields

    ' Each date is checked against its own picker's bounds. The two pickers are not compared with
    ' each other.
    If .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue Then Return False
    If .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue Then Return False
    If .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue Then Return False
    If .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue Then Return False

    ' Run last, so the label is cleared or set on every call that gets past the date checks.
    If Not Filters_IsSelected() Then Return False

    Return True
   End With
  End Function

  Public Function Filters_IsSelected() As Boolean
   With _cfg.Fields

    ' It's fine for this function to be here, because although it isn't a form or grid validation, it's part of getting the screen into a
    ' correct state  prior to doing the build of the form controls and allowing the user to use them and further change the on-screen state

    ' The selected filters determine whether the Filter About to show the auto filter info or the user-selected filter items

    ' This doesn't need to exhaustively check validation as it's only meant to return if enough of the filters are selected so that the view layer
    ' can either display the filter in an "No filters have been set" state, or else "User selected filters" state.
    ' If the Filter_IsValid error message displays and shows up an issue, then this function must return a not selected as the screen
    ' must remain unactionable by the user

    ' All this function needs to do is check if ANY filter conditions are met

    ' Set up default state
    .Filter_ValidationLabel.Caption = ""

    ' Check for any valid filters, including VALID date filter components and any other type of filter as long as it's not empty

    ' We need it to consider partial values for date filters
    If .DateFromFilterDatePicker.Value IsNot Nothing Then Return True
    ' A single date end is enough for a filter to count as selected.
    If .DateToFilterDatePicker.Value IsNot Nothing Then Return True
    ' -------------------------------------------------------------------------------------------------

    If .IsCompleteFilterCheckBox.IsChecked = True Then Return True
    ' Either completion box counts when it is ticked.
    If .IsNotCompleteFilterCheckBox.IsChecked = True Then Return True
    ' Any chosen combo value counts as a filter.
    If .TeamMemberUIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
    If .LocationIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
    If .OfficeID_ServiceLineIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
    If .OfficeIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
    ' Unticking the active-only box counts as a choice because the default first load ticks it.
    ' For example, a fresh load without spawn leaves both dates empty, both completion boxes off,
    ' no combos chosen and the box ticked. That reaches the message and returns False, which
    ' disallows the filter button.
    If .IsTeamMemberActiveFilterCheckBox.IsChecked = False Then Return True
    ' Set only when every check above has failed.
    .Filter_ValidationLabel.Caption = "Please select at least one filter"
    Return False
   End With
  End Function

  ''' <summary>
  ''' Always returns True. There are no tab-level rules for this tab, and the With block is empty.
  ''' </summary>
  Public Function ProjectEfficiency_ByTeamMemberTabFilters_IsValid() As Boolean
   With _cfg.Fields
   End With
   Return True
  End Function

  ''' <summary>
  ''' Always returns True. There are no tab-level rules for the client tab.
  ''' </summary>
  Public Function ProjectEfficiency_ByClientTabFilters_IsValid() As Boolean
   With _cfg.Fields
   End With
   Return True
  End Function

  ''' <summary>
  ''' Always returns True. The project tab accepts any client and project choice.
  ''' </summary>
  Public Function ProjectEfficiency_ByProjectTabFilters_IsValid() As Boolean
   With _cfg.Fields
   End With
   Return True
  End Function

  ''' <summary>
  ''' Always returns True. The main tab accepts any team role, client and project choice.
  ''' </summary>
  Public Function ProjectEfficiencyTabFilters_IsValid() As Boolean
   With _cfg.Fields
   End With
   Return True
  End Function

 End Class

End Namespace
