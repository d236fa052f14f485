' Handles user actions on the help-text list screen through the shared Configuration in _cfg:
' shortcut keys, grid edit clicks, filter buttons and filter-value changes. When a filter value
' changes, the handlers clear the grid cache, reset IsFilterButtonClicked and hide the results.
' Filter and Clear then call _cfg.Refresh, which decides whether RefreshGrids_GridTab reloads the
' grid. Handlers with Try blocks record failures through SetAbortAndClose. In Finally they pass
' the screen to MainForm.ScreenCriticalError once the abort flag is set.
Imports RalnoRo
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Base.App
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Screens

Namespace HelpText.List

  Public Class BusinessLogic
    Friend Sub New(ByVal config As Configuration)
      _cfg = config
    End Sub

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' F11 and Alt+C return with no action, and F4 highlights the filter-panel toggle. Alt+F and
    ''' Alt+L select and run Filter or Clear only while that button's current permission is Enabled.
    ''' </summary>
    Public Sub KeyDown(ByVal e As KeyEventArgs)
      Try
        With _cfg

          If e.KeyCode = Keys.F11 Then Exit Sub
          If e.Alt And e.KeyCode = Keys.C Then Exit Sub

          If e.KeyCode = Keys.F4 Then
            ' A zero-width expanded-filter column means the panel is collapsed, so the expand
            ' button is the one highlighted.
            If MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
              _cfg.Fields.FilterPanelExpandButton.Highlight()
            Else
              _cfg.Fields.FilterPanelCollapseButton.Highlight()
            End If
            Exit Sub
          End If

          If e.Alt And e.KeyCode = Keys.F Then
            If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Enabled Then
              .Fields.FilterPanelFilterButton.Select()
              ' FilterButton_Click ignores sender and e, so passing Nothing is enough.
              .BusinessLogic.FilterButton_Click(Nothing, Nothing)
            End If
            Exit Sub
          End If

          If e.Alt And e.KeyCode = Keys.L Then
            If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Enabled Then
              .Fields.FilterPanelClearButton.Select()
              .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
            End If
            Exit Sub
          End If

        End With

      Catch ex As ScreenDataException

        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex)

      Finally

        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try
    End Sub

    ''' <summary>
    ''' Builds the grid on first use. It reloads the grid only when the screen is not yet
    ''' initialised, the grid is dirty or Grid_DATA is not valid; otherwise the existing rows stay
    ''' and the dependency permission is left unchanged.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg

        If Not .Fields.Grid.IsInitialised Then
          .Fields.Grid.Initialise()
        End If

        If Not .IsInitialised OrElse
           .Fields.Grid.IsDirty OrElse
           Not Grid_DATA.IsValid() Then
          .DataBinder.Refresh_Grid()
          _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Enabled
        End If

      End With
    End Sub

    ''' <summary>
    ''' Opens the editor dialog with the clicked row's caption, column names and help-text ID. A row
    ''' with no CaptionID, or any other button name, does nothing.
    ''' </summary>
    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
      With _cfg.Fields
        Select Case buttonName

          Case "GRID_EDITHELPTEXTBUTTON"
            If row.Value(Fields.Grid_Columns.CaptionID) IsNot Nothing Then
              Dim returnValue = MainForm.OpenDialog(GetType(Editor.Configuration), New Editor.SpawnParameters With {
                                           .CaptionID = DirectCast(row.Value(Fields.Grid_Columns.CaptionID), Integer?),
                                           .ColumnFullName = CStr(row.Value(Fields.Grid_Columns.ColumnFullName)),
                                           .ColumnName = CStr(row.Value(Fields.Grid_Columns.ColumnName)),
                                           .HelpTextID = DirectCast(row.Value(Fields.Grid_Columns.HelpTextID), Integer?),
                                           .IsActive = True})

              ' Refreshes the screen after any result except Cancel, and also after Cancel when
              ' HasRowVersionValidation is set.
              If returnValue.Result <> Windows.Forms.DialogResult.Cancel OrElse
                  returnValue.HasRowVersionValidation Then
                _cfg.Refresh()
              End If
            End If

          Case Else
        End Select
      End With

    End Sub

    ''' <summary>
    ''' A double-click acts as the edit button when that button is Enabled, or when it is ReadOnly
    ''' and is neither a data action nor modal.
    ''' </summary>
    Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
      With _cfg.Fields
        If Fields.Grid_Columns.EditHelpTextButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Enabled OrElse
            (Fields.Grid_Columns.EditHelpTextButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.ReadOnly AndAlso
            Not Fields.Grid_Columns.EditHelpTextButton.IsDataAction AndAlso
             Not Fields.Grid_Columns.EditHelpTextButton.ControlPermissions.IsModal) Then
          ' This name must match the Case in Grid_ButtonClick, or the double-click does nothing.
          Grid_ButtonClick(sender, "GRID_EDITHELPTEXTBUTTON", row)
        End If

      End With
    End Sub

    ''' <summary>
    ''' Drops the grid cache and marks the filter as applied, so Refresh shows content as long as
    ''' the filters are valid.
    ''' </summary>
    Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg.Fields
        Grid_DATA.CacheItem = Nothing
        _cfg.IsFilterButtonClicked = True
        _cfg.Refresh()
      End With
    End Sub

    ''' <summary>
    ''' A fresh SpawnParameters stops the values passed at opening from steering Refresh, and the
    ''' filter controls are emptied before Refresh runs.
    ''' </summary>
    Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg.Fields

        Grid_DATA.CacheItem = Nothing

        _cfg.SpawnParameters = New SpawnParameters

        .ScreenIDFilterComboBox.SelectedValue = Nothing
        .HasHelpTextFilterCheckBox.IsChecked = False

        _cfg.IsFilterButtonClicked = False
        _cfg.Refresh()
      End With
    End Sub

    ''' <summary>
    ''' After collapsing, focus moves to the control after the content panel's first child, away
    ''' from the hidden filters.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectNextControl(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), System.Windows.Forms.TableLayoutPanel).Controls(0), True)
    End Sub

    Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectFirstFilter()
    End Sub

    ''' <summary>
    ''' Re-checks on every change whether Filter may be pressed. Once the screen is initialised it
    ''' also hides the results and clears IsFilterButtonClicked, so rows from the old filter values
    ''' are never shown; before initialisation, content visibility is left alone.
    ''' </summary>
    Public Sub ScreenIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
          End If
          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
        End With

      Catch ex As ScreenDataException

        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex)

      Finally

        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try

    End Sub

    ''' <summary>
    ''' Repeats the combo-box handler step for step; keep the two in line when either changes.
    ''' </summary>
    Public Sub HasHelpTextFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
          End If
          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
        End With

      Catch ex As ScreenDataException

        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex)

      Finally

        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try

    End Sub

  End Class
End Namespace
