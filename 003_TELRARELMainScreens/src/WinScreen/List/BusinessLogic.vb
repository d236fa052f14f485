' Drives a list screen that edits rows in a grid filtered by a question ID. It handles keyboard
' shortcuts, grid edits and row buttons, filter panel buttons, and save and cancel. Grid edits go
' through Grid_GridChanged, which stamps each row's validity and then recalculates button, menu
' and window permissions in Grid_RefreshControlPermissions. Saving goes through the data binder,
' then PostSave when only some rows succeeded, then a configuration refresh. All state is reached
' through the shared configuration and the Grid_DATA cache, apart from the throughKeyDown flag.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Constants
Imports TELRAREL.Common.Helpers
Imports Security = RalnoRo.WinForms.Security
Imports Constants = RalnoRo.WinForms.Constants

Namespace WinScreen.List
Public Class BusinessLogic

#Region " Properties "

    ''' <summary>
    ''' Every handler reaches fields, the data binder and screen refresh through this configuration,
    ''' so it must be supplied before any event is wired.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#End Region

#Region " Options "

#End Region

#Region " Constructors "

   Public Sub New(ByVal config As Configuration)
      _cfg = config
   End Sub

#End Region

#Region " Events "

    ''' <summary>
    ''' Each shortcut branch ends with Exit Sub, so only the first matching key is handled. F12 and
    ''' F11 only move focus to Save or Cancel. Alt+S and Alt+C also run the click handler, but only
    ''' when that button's current permission is Enabled and the Grid tab is selected.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
        Try
            With _cfg
                If e.KeyCode = Keys.F12 Then
                    If .Fields.Tabs.SelectedTab = "Grid" Then

                        _cfg.Fields.GridSaveButton.Select()

                    End If
                    Exit Sub
                End If

                If e.Alt And e.KeyCode = Keys.S Then
                    If .Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
                        If .Fields.Tabs.SelectedTab = "Grid" Then

                            .Fields.GridSaveButton.Select()
                            .BusinessLogic.GridSaveButton_Click(Nothing, Nothing)

                        End If
                    End If

                    Exit Sub
                End If

                If e.KeyCode = Keys.F11 Then
                    If .Fields.Tabs.SelectedTab = "Grid" Then

                        _cfg.Fields.GridCancelButton.Select()

                    End If
                    Exit Sub
                End If

                If e.Alt And e.KeyCode = Keys.C Then
                    If .Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
                        If .Fields.Tabs.SelectedTab = "Grid" Then

                            .Fields.GridCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)

                        End If
                    End If

                    Exit Sub
                End If

                If e.KeyCode = Keys.F4 Then

                    ' A zero-width expanded filter column means the panel is collapsed, so the
                    ' expand button is highlighted; otherwise the collapse button is.
                    If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                        _cfg.Fields.FilterPanelExpandButton.Highlight()
                    Else
                        _cfg.Fields.FilterPanelCollapseButton.Highlight()
                    End If


                    Exit Sub
                End If

                ' Alt+F and Alt+L are not tied to the Grid tab; they check only the filter
                ' button's own permission.
                If e.Alt And e.KeyCode = Keys.F Then
                    If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then

                        .Fields.FilterPanelFilterButton.Select()
                        .BusinessLogic.FilterButton_Click(Nothing, Nothing)

                    End If

                    Exit Sub
                End If

                If e.Alt And e.KeyCode = Keys.L Then
                    If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then

                        .Fields.FilterPanelClearButton.Select()
                        .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)

                    End If

                    Exit Sub
                End If

            End With
        Catch ex As ScreenDataException
            ' A ScreenDataException passes on its parameter text and user message; any other
            ' exception aborts with the exception alone.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' This runs after either catch, so the critical error screen appears whenever an abort
            ' has been flagged on the configuration.
            If _cfg.IsAbortAndClose = True Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The grid is initialised on the first visit to its tab. Data is reloaded only when the
    ''' configuration is not initialised, the grid is dirty, or the cached grid data is invalid, so
    ''' returning to the tab with a valid cache keeps the current rows. The dependency permission is
    ''' enabled only after such a reload.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

        If Not _cfg.Fields.Grid.IsInitialised Then
            _cfg.Fields.Grid.Initialise()
        End If

        If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
            _cfg.DataBinder.Refresh_Grid()

            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
        End If
    End Sub


    ''' <summary>
    ''' Stores the row's validity in the ISVALID column so Grid_IsValid can find bad rows by
    ''' scanning the data. A null row skips this step, but permissions are still recalculated.
    ''' </summary>
    Public Sub Grid_GridChanged(sender As Object, row As GridRow)

        If row IsNot Nothing Then
            row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
        End If

        Grid_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.DataSaved, _cfg.Fields.Grid.Name)
    End Sub

#Region " Button Causes Columns Changes "

    Public Sub Grid_CellEditorInitialised(sender As Object, column As GridColumn, row As GridRow)

    End Sub

    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

        With _cfg.Fields
            '   Grid button commands
            Select Case buttonName

                Case "GRID_DELETEBUTTON"

                    ' An existing row (not newly added) with no WinScreenID is refused with a
                    ' message instead of being deleted.
                    If Not .Grid.CurrentRow(False).IsAdded AndAlso .Grid.CurrentRow(False).Value(Fields.Grid_Columns.WinScreenID) Is Nothing Then
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
                        Exit Sub
                    End If

                    ' Rows with no ID (Nothing or DBNull) are removed from the grid outright. Rows
                    ' with an ID only have ISDELETED toggled, so a second click restores them.
                    If .Grid.CurrentRow(False).Value(Fields.Grid_Columns.WinScreenID) Is Nothing OrElse .Grid.CurrentRow(False).Value(Fields.Grid_Columns.WinScreenID) Is DBNull.Value Then
                        .Grid.DeleteCurrentRow()
                    Else
                        .Grid.CurrentRow(False).Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not .Grid.CurrentRow(False).Value(Fields.Grid_Columns.COLUMN_ISDELETED)
                    End If

                    .Grid.RepaintCurrentRow()

                    ' The grid must be flagged dirty before Grid_GridChanged runs, so the
                    ' permission refresh sees the change and enables Cancel.
                    .Grid.IsDirty = True
                    Grid_GridChanged(.Grid, .Grid.CurrentRow(False))

                ' Sort buttons reorder through the grid, then revalidate the row that was passed
                ' in and refresh permissions.
                Case Fields.Grid_Columns.COLUMN_SORTORDERUPBUTTON.ColumnName

                    .Grid.SortUp()
                    Grid_GridChanged(sender, row)

                Case Fields.Grid_Columns.COLUMN_SORTORDERDOWNBUTTON.ColumnName

                    .Grid.SortDown()
                    Grid_GridChanged(sender, row)


            End Select
        End With
    End Sub
   Friend Sub Grid_RowClick(sender As Object, column As GridColumn, row As GridRow)

      With _cfg.Fields
         ' The error button only reacts on rows whose error flag is set. Empty error text falls
         ' back to a generic message.
         If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG)) = True Then
            If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
               RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(CStr(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT)), False)
            Else
               RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
            End If
         End If
      End With

   End Sub

#End Region

#Region " Filter Panel Button Clicks "

   ''' <summary>
   ''' Clears the cached grid data and flags the filter as applied before Refresh, so the refresh
   ''' sees that filtering was requested.
   ''' </summary>
   Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

      With _cfg.Fields

         '   Clear grid cache items
         Grid_DATA.CacheItem = Nothing

         '   Flag filter button click
         _cfg.IsFilterButtonClicked = True

         '   Refresh screen configuration
         _cfg.Refresh()

      End With

   End Sub

   ''' <summary>
   ''' Resets spawn parameters and the question filter and clears the filter flag before Refresh, so
   ''' the refresh runs with no filter values.
   ''' </summary>
   Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

      With _cfg.Fields

         '   Clear grid cache items
         Grid_DATA.CacheItem = Nothing

         '   Reinitialise spawn parameters
         _cfg.SpawnParameters = New SpawnParameters

         '   Clear filter control values
         .QuestionIDFilterComboBox.SelectedValue = Nothing

         '   Flag filter button click
         _cfg.IsFilterButtonClicked = False

         '   Refresh screen configuration
         _cfg.Refresh()

      End With

   End Sub


   Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
      ' Moves focus to the first control of the content panel. The DirectCast throws if that panel
      ' is not a TableLayoutPanel.
      _cfg.SelectNextControl(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)
   End Sub

   Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

      _cfg.SelectFirstFilter()
   End Sub

   ''' <summary>
   ''' Any change to the question filter enables the Filter button only while the binder reports the
   ''' filters valid. Once the screen is initialised, it also hides the content panel and clears the
   ''' filter flag, so old results are not shown against the new filter.
   ''' </summary>
   Public Sub QuestionIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

      Try
         With _cfg.Fields

            '   Control the enabled state of the filter button
            If _cfg.DataBinder.Filters_IsValid() Then
               .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
            Else
               .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
            End If

            '   Clear grid cache items
            Grid_DATA.CacheItem = Nothing

            '   Clear grid filter panel and grid
            If _cfg.IsInitialised Then

               '   Flag filter button click
               _cfg.IsFilterButtonClicked = False

               '   Clear the content panel 
               _cfg.SetContentPanelVisibility(False)

            End If

         End With
      Catch ex As ScreenDataException
         _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
     Catch ex As Exception
         _cfg.SetAbortAndClose(ex)
      Finally
         If _cfg.IsAbortAndClose = True Then
            MainForm.ScreenCriticalError(_cfg)
         End If
      End Try
   End Sub

#End Region


#End Region

#Region " Control Permissioning "

   ''' <summary>
   ''' Holds the dirty state last applied to the modal permissions. It starts False, so a refresh
   ''' while the screen is clean skips the cascade.
   ''' </summary>
   Dim throughKeyDown As Boolean

   ''' <summary>
   ''' The screen counts as dirty if the binder or the grid is dirty. The cascade block runs only
   ''' when that state differs from throughKeyDown. For example, on the first edit (True vs False)
   ''' the main form becomes modal, other windows and both menus become read-only, the filter combo
   ''' becomes read-only, and Filter and Clear are disabled; after a clean refresh they are all
   ''' re-enabled. Save and Cancel are set on every call.
   ''' </summary>
   Public Sub Grid_RefreshControlPermissions(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)

      With _cfg.Fields

         Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
         If _cfg.Fields.Grid.IsDirty Then isDirty = True

         Dim gridIsValid As Boolean = True

         '   Check grid data integrity 
         If Not Grid_IsValid() Then gridIsValid = False

         '   Dirty section - applicable to items that are dependant on the dirty state of the entire screen
         '                     setting the state forces a cascade effect to child controls

         If isDirty <> throughKeyDown Then

            throughKeyDown = isDirty

            App.MainForm.IsModal = isDirty

            Dim nonActiveWindowsPermissionType As Security.PermissionType
            Dim modalPermissionType As Security.PermissionType

            If isDirty = True Then
               nonActiveWindowsPermissionType = Security.PermissionType.ReadOnly
               modalPermissionType = Security.PermissionType.Disabled
            Else
               nonActiveWindowsPermissionType = Security.PermissionType.Enabled
               modalPermissionType = Security.PermissionType.Enabled
            End If

            App.MainForm.SetNonActiveWindows(nonActiveWindowsPermissionType)

            App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = nonActiveWindowsPermissionType
            App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = nonActiveWindowsPermissionType

            .QuestionIDFilterComboBox.ControlPermissions.ModalPermissionType = nonActiveWindowsPermissionType
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = modalPermissionType
            .FilterPanelClearButton.ControlPermissions.ModalPermissionType = modalPermissionType


         End If

         ' Save needs unsaved changes and valid grid data; Cancel, below, needs only unsaved
         ' changes.
         If isDirty AndAlso gridIsValid <> False Then
            .GridSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
         Else
            .GridSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
         End If

         If isDirty Then
            .GridCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
         Else
            .GridCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
         End If

         .Grid.ApplyPermissionType()

      End With

   End Sub

#End Region

#Region " Data Validation "

   ''' <summary>
   ''' A disabled grid or missing data counts as valid. Otherwise any data row whose stored ISVALID
   ''' is false fails the grid. The current row is revalidated only when the grid is dirty, because
   ''' a clean current row was stamped by an earlier change.
   ''' </summary>
   Public Function Grid_IsValid() As Boolean

      With _cfg.Fields

         '   If the grid is only visible or there is no data, return is valid
         If .Grid.ControlPermissions.CurrentPermissionType = Security.PermissionType.Disabled OrElse .Grid.Data Is Nothing Then
            Return True
         End If

         '   If the underline data is invalid, return is not valid
         If (From dataRow In .Grid.Data
             Where Not dataRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName)).Any Then

            Return False
         End If

         '   Get the current dirty grid row
         Dim row As GridRow = .Grid.CurrentRow(True)

         '   If the positional row is not validated, validate it
         If row Is Nothing OrElse Not .Grid.IsDirty Then
            Return True
         End If

         Return Grid_RowIsValid(row)

      End With

   End Function

   ''' <summary>
   ''' A null row is invalid. A row marked deleted passes whatever its contents, so a deleted row
   ''' with no caption returns True. Any other row needs QuestionID, ScreenName and Caption all to
   ''' be non-Nothing.
   ''' </summary>
   Public Function Grid_RowIsValid(row As GridRow) As Boolean

      With _cfg.Fields

         If row Is Nothing Then
            Return False
         End If

         '   Is Deleted
         If CBool(row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED)) Then
            Return True
         End If

         '   Question ID
         If row.ValidationValue(Fields.Grid_Columns.QuestionID) Is Nothing Then
            Return False
         End If

         '   ScreenName
         If row.ValidationValue(Fields.Grid_Columns.ScreenName) Is Nothing Then
            Return False
         End If

         '   Caption
         If row.ValidationValue(Fields.Grid_Columns.Caption) Is Nothing Then
            Return False
         End If

         Return True

      End With

   End Function

#End Region

#Region " Save and Cancel Button Clicks "

   ''' <summary>
   ''' Exits unless the Save button is currently enabled, so both the click and Alt+S are gated
   ''' here. The data binder's result decides the outcome. A partial success also triggers PostSave.
   ''' When errors remain, the message is formatted from ErrorCount; for example, 3 gives "3
   ''' record(s) could not be saved...".
   ''' </summary>
   Public Sub GridSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)

      Dim validated As Boolean = True
      Dim saved As Boolean = True
      Dim postSaveRequired As Boolean = False

      With _cfg.Fields

         '   Return if the control is not enabled
         If .GridSaveButton.ControlPermissions.CurrentPermissionType <> Security.PermissionType.Enabled Then
            Exit Sub
         End If

         '   Check entity validator's passed
         If validated Then

            '   If validated, save
            If saved Then
               saved = _cfg.DataBinder.Grid_Save()
            End If

            If .Grid.IsPartialSuccess Then

               '   Repopulate the grid
               postSaveRequired = True

            End If

            If .Grid.HasError Then
               .Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)
            Else
               .Grid.SaveErrorMessage = Nothing
            End If

         End If

         If postSaveRequired Then
            _cfg.BusinessLogic.PostSave()
         End If

         ' A full save refreshes the whole screen. A failed save reloads only the grid and shows
         ' the stored error message.
         If validated And saved Then
            _cfg.Refresh()

         ElseIf validated Then

            _cfg.DataBinder.Refresh_Grid()

            '   Display error messages
            If .Grid.HasError Then
               RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage, False)
            End If

         End If

      End With

   End Sub

   ''' <summary>
   ''' Discards edits by refreshing the whole configuration.
   ''' </summary>
   Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)

      With _cfg.Fields

         _cfg.Refresh()

      End With

   End Sub

#End Region

   Friend Sub Grid_Leave(sender As Object, e As EventArgs)
      With _cfg.Fields

         ' When the grid is left with invalid data, a row still being entered as new is removed.
         ' Other invalid rows stay for the user to correct.
         If Not Grid_IsValid() Then

            If .Grid.CurrentRow(False) IsNot Nothing AndAlso .Grid.CurrentRow(False).IsNewRow Then
               .Grid.DeleteCurrentRow()
            End If

         End If
      End With
   End Sub

   ''' <summary>
   ''' Runs the WinScreen_SortOrder data-layer call. On failure, only non-validation errors are
   ''' logged, but the user message is shown either way. The screen is refreshed whether or not the
   ''' call succeeds, and the success flag is returned.
   ''' </summary>
   Friend Function PostSave() As Boolean

      With _cfg.Fields

         Dim result As TELRAREL.Common.DAL.Framework.ProcResult
         Dim success As Boolean = True

         result = TELRAREL.Common.Helpers.RENNONOR.DataLayer.WinScreen_SortOrder.Execute()

         If Not result.Success Then
            success = False

            If result.IsNotValidation Then
               MainForm.LogScreenProcResultError(result)
            End If

            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)

         End If

         _cfg.Refresh()

            Return success
      End With

    End Function

End Class
End Namespace
