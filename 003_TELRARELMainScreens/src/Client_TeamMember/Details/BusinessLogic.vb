' Handles user interaction on a grid screen that has four filter combo boxes: select/deselect-all,
' cell edits, keyboard shortcuts, filter apply and clear, error display, and save and cancel. Most
' state changes go through Grid_RefreshControlPermissions, which treats the screen as modal while
' the data binder or grid is dirty. While modal, it locks the menus, other windows and filters,
' and it shows Save and Cancel only when they apply. All shared state lives in the Configuration
' given to the constructor: Fields holds the controls, DataBinder loads and saves grid data, and
' Refresh reloads the screen. Filter changes discard the Grid_DATA cached item before any reload.
Imports TELRAREL.Common
Imports TELRAREL.Common.Constants
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.GeneralHelpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Tab.Tab
Imports System.Data
Imports System.Windows.Forms
Imports System.Drawing

Namespace Client_TeamMember.Details

''' <summary>
''' Every handler reads and writes the same Configuration, so the dirty flags and permissions set in
''' one handler are what the next handler sees.
''' </summary>
Public Class BusinessLogic

#Region "Constructors"

  ''' <summary>
  ''' Stores the screen configuration that every handler works through; it is never replaced
  ''' afterwards.
  ''' </summary>
  Public Sub New(config As Configuration)
    _cfg = config
  End Sub

#End Region 'Constructors

  ''' <summary>
  ''' Clears IsSelected and COLUMN_HASCHANGED on every row and marks the grid clean. The permission
  ''' refresh then leaves modal mode, unless the data binder itself is still dirty.
  ''' </summary>
  Public Sub Grid_DeselectAllButton_Click(sender As Object, e As EventArgs)

    With _cfg.Fields

      MousePointerHelper.ShowUIHourGlass()

      If IsNotEmpty(.Grid.Data) Then

        For Each row As DataRow In .Grid.Data.Rows
          row.SetField(Fields.Grid_Columns.IsSelected.ColumnName, False)
          row.SetField(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, False)
        Next

        ' This is reset before the permission refresh because that refresh reads Grid.IsDirty to
        ' decide whether the screen stays modal.
        .Grid.IsDirty = False

        _cfg.BusinessLogic.Grid_RefreshControlPermissions(UserInteractionType.ButtonClick, .Grid.Name)

      End If

      MousePointerHelper.HideUIHourGlass()

    End With

  End Sub

  ''' <summary>
  ''' Marks every row as selected and changed, then makes the grid dirty so the permission refresh
  ''' enters modal mode and shows Save and Cancel.
  ''' </summary>
  Public Sub Grid_SelectAllButton_Click(sender As Object, e As EventArgs)

    With _cfg.Fields

      MousePointerHelper.ShowUIHourGlass()

      If IsNotEmpty(.Grid.Data) Then

        For Each row As DataRow In .Grid.Data.Rows
          row.SetField(Fields.Grid_Columns.IsSelected.ColumnName, True)
          row.SetField(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, True)
        Next

        ' The loop above has just set COLUMN_HASCHANGED on every row, so this filter finds rows
        ' whenever the table has any.
        If Filter(.Grid.Data, Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, True).Rows.Count > 0 Then
          .Grid.IsDirty = True
          _cfg.BusinessLogic.Grid_RefreshControlPermissions(UserInteractionType.ButtonClick, .Grid.Name)
        End If

      End If

      MousePointerHelper.HideUIHourGlass()

    End With

  End Sub

  ''' <summary>
  ''' Maps keyboard shortcuts to screen actions. Each matched key returns at once, so only one
  ''' branch runs for each key press. Any exception marks the screen for abort-and-close.
  ''' </summary>
  Public Sub KeyDown(e As KeyEventArgs)

    Try

      With _cfg

        'F12. This is where the F12 save shortcut happens. Setting F12 to focus on the save button
        'automatically invokes the Click event for it.
        If e.KeyCode = Keys.F12 Then

          ' F12 only moves focus to Save, and only on the "Grid" tab; per the comment above, the
          ' focus change is what triggers the click.
          If .Fields.Tabs.SelectedTab = "Grid" Then
            _cfg.Fields.GridSaveButton.Select()

          End If

          Return

        ElseIf e.Alt And e.KeyCode = Keys.S Then
          ' Alt+S calls the save handler directly, so it checks here that Save is writable, which
          ' is the same check GridSaveButton_Click makes again.
          If .Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Write AndAlso
             .Fields.Tabs.SelectedTab = "Grid" Then
            _cfg.Fields.GridSaveButton.Select()
            .BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
          End If

          Return

        ElseIf e.KeyCode = Keys.F11 Then

          ' F11 mirrors F12 for the Cancel button, again only on the "Grid" tab.
          If .Fields.Tabs.SelectedTab = "Grid" Then
            _cfg.Fields.GridCancelButton.Select()

          End If

          Return

        ElseIf e.Alt And e.KeyCode = Keys.C Then
          ' Alt+C cancels only when Cancel is writable, which Grid_RefreshControlPermissions
          ' allows only while the screen is dirty.
          If .Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Write AndAlso
             .Fields.Tabs.SelectedTab = "Grid" Then
            _cfg.Fields.GridCancelButton.Select()
            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
          End If

          Return

        'F4
        ElseIf e.KeyCode = Keys.F4 Then
          ' A width of zero on the expanded filter column means the panel is collapsed, so F4
          ' highlights Expand; otherwise it highlights Collapse.
          If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
            _cfg.Fields.FilterPanelExpandButton.Highlight()
          Else
            _cfg.Fields.FilterPanelCollapseButton.Highlight()
          End If

          Return

        'Alt F
        ElseIf e.Alt And e.KeyCode = Keys.F Then
          ' Alt+F and Alt+L act only while their buttons are writable. The filter combo handlers
          ' hide the Filter button when filters are invalid, and modal mode hides both buttons.
          If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Write Then
            _cfg.Fields.FilterPanelFilterButton.Select()
            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
          End If

          Return

        'Alt L
        ElseIf e.Alt And e.KeyCode = Keys.L Then
          If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Write Then
            _cfg.Fields.FilterPanelClearButton.Select()
            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
          End If

          Return

        End If

      End With

    Catch eDe As ScreenDataException

      ' A ScreenDataException passes its parameter text and user-facing message along; any other
      ' exception is passed with no extra detail.
      _cfg.SetAbortAndClose(eDe, eDe.Message, eDe.ParameterText, eDe.UserErrorMessage)

    Catch ex As Exception

      _cfg.SetAbortAndClose(ex)

    Finally

      ' The Finally checks the abort flag, so the critical-error path runs whenever the flag is
      ' set on exit, not only after an exception in this call.
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If

    End Try

  End Sub

  ''' <summary>
  ''' Prepares the grid when its tab is shown. It initialises the control once, then reloads data
  ''' only when the screen is not yet initialised, the grid is dirty, or Grid_DATA is not valid.
  ''' </summary>
  Public Sub RefreshGrids_GridTab(Optional sender As Object = Nothing, Optional e As EventArgs = Nothing)

    'Only re-initialise the grid if it hasn't been done before.
    If Not _cfg.Fields.Grid.IsInitialised Then
      _cfg.Fields.Grid.Initialise()
    End If

    If Not _cfg.IsInitialised OrElse
       _cfg.Fields.Grid.IsDirty OrElse
       Not Grid_DATA.IsValid Then

      _cfg.DataBinder.Refresh_Grid()

      ' After a reload, the grid's dependency permission is set to Write so the grid can be
      ' edited.
      _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Write

    End If

  End Sub

  ''' <summary>
  ''' Stores the row's validity in COLUMN_ISVALID, which Grid_IsValid later scans. A Nothing row is
  ''' skipped, but permissions are still recomputed.
  ''' </summary>
  Public Sub Grid_GridChanged(sender As Object, row As GridRow)

    If row IsNot Nothing Then
      row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
    End If

    Grid_RefreshControlPermissions(UserInteractionType.ButtonClick, _cfg.Fields.Grid.Name)

  End Sub

  ''' <summary>
  ''' Editing any column other than IsSelected ticks IsSelected on that row. Unticking IsSelected
  ''' clears the row's changed flag. When no row is left selected, the grid is marked clean and
  ''' permissions are recomputed a second time, because the first refresh inside Grid_GridChanged
  ''' ran while the grid was still dirty.
  ''' </summary>
  Public Sub Grid_CellValueChanged(sender As Object, column As GridColumn, row As GridRow)

    With _cfg.Fields
      Grid_GridChanged(sender, row)

      If column Is Fields.Grid_Columns.IsSelected Then
        If row.Value(Fields.Grid_Columns.IsSelected) = False Then
          row.Value(Fields.Grid_Columns.COLUMN_HASCHANGED) = False
        End If
      Else
        row.Value(Fields.Grid_Columns.IsSelected) = True
      End If

      If IsEmpty(Filter(.Grid.Data, Fields.Grid_Columns.IsSelected.ColumnName, True)) Then
        .Grid.IsDirty = False
        _cfg.BusinessLogic.Grid_RefreshControlPermissions(UserInteractionType.ButtonClick, .Grid.Name)
      End If

    End With

  End Sub

  ''' <summary>
  ''' Shows the stored error text when the user clicks the error button of a row whose error flag is
  ''' set. Clicks on any other column, or on rows without the flag, do nothing.
  ''' </summary>
  Friend Sub Grid_RowClick(sender As Object, column As GridColumn, row As GridRow)

    With _cfg.Fields

      'Only react to clicks on the ERRORBUTTON column
      '==================================================
      If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso
        CBool(row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG)) Then

        'If the ERRORTEXT is populated then show it
        '================================================
        If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> String.Empty Then
          MessageBoxHelper.ShowOK(CStr(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT)), False)
        Else
          MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
        End If

      End If
    End With 'Fields

  End Sub

  ''' <summary>
  ''' Drops the cached grid data and records that the filter was applied before the full Refresh, so
  ''' the reload works from the current combo values.
  ''' </summary>
  Public Sub FilterButton_Click(sender As Object, e As EventArgs)

    With _cfg.Fields

      Grid_DATA.CacheItem = Nothing

      _cfg.IsFilterButtonClicked = True
      _cfg.Refresh()

    End With

  End Sub

  ''' <summary>
  ''' Resets the spawn parameters and all four filter combo boxes, then marks the filter as not
  ''' applied before reloading.
  ''' </summary>
  Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)

    With _cfg.Fields

      Grid_DATA.CacheItem = Nothing

      _cfg.SpawnParameters = New SpawnParameters

      .TeamMemberUIDFilterComboBox.SelectedValue = Nothing
      .NewTaxContactUIDFilterComboBox.SelectedValue = Nothing
      .NewAdminUIDFilterComboBox.SelectedValue = Nothing
      .NewSalesPersonUIDFilterComboBox.SelectedValue = Nothing

      _cfg.IsFilterButtonClicked = False

      _cfg.Refresh()

    End With

  End Sub

  ''' <summary>
  ''' After collapsing the filter panel, moves focus to the first control inside the content panel,
  ''' so focus does not stay on a hidden filter control.
  ''' </summary>
  Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)

    App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

    With _cfg

      .SelectNextControl(CType(.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls.Item(0), True)

    End With

  End Sub

  ''' <summary>
  ''' After expanding the filter panel, moves focus to the first filter.
  ''' </summary>
  Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)

    App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

    With _cfg

      .SelectFirstFilter()

    End With

  End Sub

  ''' <summary>
  ''' Shows the Filter button only while the data binder reports the filters as valid. A change also
  ''' discards cached grid data. Once the screen is initialised, it marks the filter as not applied
  ''' and hides the content panel until Filter is pressed again.
  ''' </summary>
  Public Sub TeamMemberUIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

    Try

      With _cfg.Fields

        'Set the filter button permissions.
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hide
        End If

        'Clean up.
        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

      End With

    Catch e_De As ScreenDataException

      _cfg.SetAbortAndClose(e_De, e_De.Message, e_De.ParameterText, e_De.UserErrorMessage)

    Catch ex As Exception

      _cfg.SetAbortAndClose(ex)

    Finally

      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If

    End Try

  End Sub

  ''' <summary>
  ''' Same rules as the team member filter handler: the Filter button follows filter validity, and a
  ''' change hides the content.
  ''' </summary>
  Public Sub NewTaxContactUIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

    Try

      With _cfg.Fields

        'Set the filter button permissions.
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hide
        End If

        'Clean up.
        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

      End With

    Catch e_De As ScreenDataException

      _cfg.SetAbortAndClose(e_De, e_De.Message, e_De.ParameterText, e_De.UserErrorMessage)

    Catch ex As Exception

      _cfg.SetAbortAndClose(ex)

    Finally

      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If

    End Try

  End Sub

  ''' <summary>
  ''' Same rules as the other filter handlers, applied to the admin combo box.
  ''' </summary>
  Public Sub NewAdminUIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

    Try

      With _cfg.Fields

        'Set the filter button permissions.
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hide
        End If

        'Clean up.
        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

      End With

    Catch e_De As ScreenDataException

      _cfg.SetAbortAndClose(e_De, e_De.Message, e_De.ParameterText, e_De.UserErrorMessage)

    Catch ex As Exception

      _cfg.SetAbortAndClose(ex)

    Finally

      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If

    End Try

  End Sub

  ''' <summary>
  ''' Same rules as the other filter handlers, applied to the sales person combo box.
  ''' </summary>
  Public Sub NewSalesPersonUIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

    Try

      With _cfg.Fields

        'Set the filter button permissions.
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hide
        End If

        'Clean up.
        Grid_DATA.CacheItem = Nothing

        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If

      End With

    Catch e_De As ScreenDataException

      _cfg.SetAbortAndClose(e_De, e_De.Message, e_De.ParameterText, e_De.UserErrorMessage)

    Catch ex As Exception

      _cfg.SetAbortAndClose(ex)

    Finally

      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If

    End Try

  End Sub

  ''' <summary>
  ''' Recomputes what the user may touch, based on whether there are pending edits. The screen
  ''' counts as dirty if either the data binder or the grid is dirty. Menus, other windows and
  ''' filters change only when that state differs from pri_ScreenIsModal. For example, the first
  ''' edit flips the state from False to True and locks them; later edits leave them alone. The Save
  ''' and Cancel buttons are re-evaluated on every call.
  ''' </summary>
  Public Sub Grid_RefreshControlPermissions(Optional userInteractionType As UserInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.None, Optional gridName As String = Nothing)

    'Set modal flag(s)
    '*************************************
    Dim setTo_ScreenPermission_Write As PermissionType
    Dim setTo_ScreenPermission_SubWrite As PermissionType

    With _cfg.Fields

      Dim bolGrid_DataBinderIsDirty As Boolean = _cfg.DataBinder.IsDirty

      If _cfg.Fields.Grid.IsDirty Then
        bolGrid_DataBinderIsDirty = True
      End If

      Dim bolGrid_IsValid As Boolean = True

      'Set as invalid if any Grid row is invalid
      If Not Grid_IsValid() Then
        bolGrid_IsValid = False
      End If

      'Set the Modal Permission for Grid
      '================================================
      If bolGrid_DataBinderIsDirty <> pri_ScreenIsModal Then

        pri_ScreenIsModal = bolGrid_DataBinderIsDirty
        App.MainForm.IsModal = bolGrid_DataBinderIsDirty

        'Executed on Modal
        '*************************************
        If bolGrid_DataBinderIsDirty Then

          ' While modal, menus, other windows and filter combos become read-only, and the Filter
          ' and Clear buttons are hidden.
          setTo_ScreenPermission_Write = PermissionType.Read
          setTo_ScreenPermission_SubWrite = PermissionType.Hide

        Else

          'Executed on Un-Modal
          '*************************************
          setTo_ScreenPermission_Write = PermissionType.Write
          setTo_ScreenPermission_SubWrite = PermissionType.Write

        End If

        App.MainForm.SetNonActiveWindows(setTo_ScreenPermission_Write)

        App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = setTo_ScreenPermission_Write
        App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = setTo_ScreenPermission_Write

        .TeamMemberUIDFilterComboBox.ControlPermissions.ModalPermissionType = setTo_ScreenPermission_Write
        .NewTaxContactUIDFilterComboBox.ControlPermissions.ModalPermissionType = setTo_ScreenPermission_Write
        .NewAdminUIDFilterComboBox.ControlPermissions.ModalPermissionType = setTo_ScreenPermission_Write
        .NewSalesPersonUIDFilterComboBox.ControlPermissions.ModalPermissionType = setTo_ScreenPermission_Write

        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = setTo_ScreenPermission_SubWrite
        .FilterPanelClearButton.ControlPermissions.ModalPermissionType = setTo_ScreenPermission_SubWrite

      End If

      'Set the Modal Permission for Save button
      '=============================================================================================
      If bolGrid_DataBinderIsDirty AndAlso
         bolGrid_IsValid Then

        .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Write

      Else
        .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Hide

      End If

      'Set the Modal Permission for Cancel button
      '=============================================================================================
      If bolGrid_DataBinderIsDirty Then

        .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Write

      Else
        .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Hide

      End If

      'Apply the grid permissions
      '==================================================================

      .Grid.ApplyPermissionType()

    End With

  End Sub

  ''' <summary>
  ''' Returns True when the grid is hidden or has no data. Otherwise it looks for rows whose
  ''' COLUMN_ISVALID is False. Rows with a null flag do not count as invalid, because comparing
  ''' Nothing to False does not pass the Where clause.
  ''' </summary>
  Public Function Grid_IsValid() As Boolean

    With _cfg.Fields

      If .Grid.ControlPermissions.CurrentPermissionType = PermissionType.Hide OrElse
         .Grid.Data Is Nothing Then

        Return True

      End If

      Dim validateGrid = From row As DataRow In .Grid.Data
                         Where row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName) = False

      Dim hasValidationErrors As Boolean = validateGrid.Any

      Dim currentRow As GridRow = .Grid.CurrentRow(True)

      ' With no flagged rows and a dirty grid, the current row is checked directly, since the last
      ' edited row may not have raised the change event that sets its flag.
      If hasValidationErrors = False AndAlso
       .Grid.IsDirty AndAlso currentRow IsNot Nothing Then
        'Last row don't fire a validation or column change event.
        Return Grid_RowIsValid(currentRow)

      End If

      'Return False (bad) if any row is invalid, otherwise true.
      Return Not hasValidationErrors

    End With

  End Function

  ''' <summary>
  ''' A row is valid whenever it exists; a Nothing row is the only case that returns False.
  ''' </summary>
  Public Function Grid_RowIsValid(row As GridRow) As Boolean

    With _cfg.Fields

      If row Is Nothing Then
        Return False
      End If

      Return True

    End With

  End Function

  ''' <summary>
  ''' Saves the grid through the data binder when Save is writable. Both flags start True, so
  ''' Grid_Save always runs on that path. Success reloads the whole screen. Failure reloads only the
  ''' grid and shows the error count, so the user can correct or cancel the failed rows.
  ''' </summary>
  Public Sub GridSaveButton_Click(sender As Object, e As EventArgs)

    Dim bolAttemptOnlySaveGrid As Boolean = True
    Dim bolOnlySaveGridIsSuccessful As Boolean = True

    With _cfg.Fields

      If .GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Write Then

        If bolAttemptOnlySaveGrid Then
          If bolOnlySaveGridIsSuccessful Then
            bolOnlySaveGridIsSuccessful = _cfg.DataBinder.Grid_Save()
          End If

          If .Grid.IsPartialSuccess Then
          End If

          If .Grid.HasError Then
            ' For example, with an ErrorCount of 3 the message reads "3 record(s) could not be
            ' saved. ..."
            .Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)
          Else
            .Grid.SaveErrorMessage = Nothing
          End If
        End If

        'On the One Get / Many Set archetype, Only Refresh the screen (One 'Get') after
        'we know that the screen has to be reloaded such as when all the Sets are successful.
        'Otherwise, refresh only the grids in this screen.

        If bolAttemptOnlySaveGrid And
           bolOnlySaveGridIsSuccessful Then

          _cfg.Refresh()

        ElseIf bolAttemptOnlySaveGrid Then

          ' Only the grid is reloaded here, so the screen stays as it is while the failed rows are
          ' shown with their error icons.
          _cfg.DataBinder.Refresh_Grid()

          If .Grid.HasError Then
            MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage, False)
          End If

        End If

      End If

    End With

  End Sub

  ''' <summary>
  ''' Cancels by reloading the screen through Refresh; nothing is written to the data binder here.
  ''' </summary>
  Public Sub CancelButton_Click(sender As Object, e As EventArgs)

    With _cfg.Fields

      _cfg.Refresh()

    End With

  End Sub

  ''' <summary>
  ''' When focus leaves an invalid grid while the current row is a new, uncommitted row, that row is
  ''' deleted so it does not keep the grid invalid.
  ''' </summary>
  Friend Sub Grid_Leave(sender As Object, e As EventArgs)

    With _cfg.Fields

      'If the Grid is not valid, i.e. the last row is sitting in edit mode and has not been validated,
      'then the last row is effectively invalid. Therefore, delete it.
      '==================================================================================
      If Not Grid_IsValid() AndAlso
         .Grid.CurrentRow(False) IsNot Nothing AndAlso
         .Grid.CurrentRow(False).IsNewRow Then

        .Grid.DeleteCurrentRow()

      End If

    End With

  End Sub

#Region "Private"

  Private ReadOnly _cfg As Configuration

  ''' <summary>
  ''' Last modal state applied to the main form. It starts False, and Grid_RefreshControlPermissions
  ''' compares against it so the main-form lock changes only on a transition.
  ''' </summary>
  Private pri_ScreenIsModal As Boolean

#End Region 'Private

End Class

End Namespace
