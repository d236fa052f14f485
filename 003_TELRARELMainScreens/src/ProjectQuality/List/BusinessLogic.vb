' Handles user actions on the QA To Do list screen: keyboard shortcuts, grid buttons and
' double-clicks, the filter panel buttons and the team member filter. Every handler works through
' the Configuration passed to the constructor. Most handlers only clear the cached grid data or
' change IsFilterButtonClicked and then call Configuration.Refresh, which decides whether content
' is shown and whether RefreshGrids_GridTab reloads the grid. KeyDown and the filter combo handler
' turn exceptions into the configuration's abort-and-close state and raise the critical-error
' screen from Finally.
Imports TELRAREL.Common.Enums
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace ProjectQuality.List

  Public Class BusinessLogic

    ''' <summary>
    ''' Shared screen state; this class keeps none of its own, so flags and data it changes are seen
    ''' by Configuration.Refresh.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(ByVal config As Configuration)
      _cfg = config
    End Sub

    Public Sub KeyDown(e As KeyEventArgs)

      Try

        With _cfg

          '==================================================================================
          '* F11 & ALT+C
          '----------------------------------------------------------------------------------
          If e.KeyCode = Keys.F11 OrElse (e.Alt And e.KeyCode = Keys.C) Then Return
          '==================================================================================


          '==================================================================================
          '* F4
          '----------------------------------------------------------------------------------
          If e.KeyCode = Keys.F4 Then

            ' A zero-width expanded-filter column means the panel is collapsed, so F4 highlights
            ' the expand button, otherwise the collapse button; it only highlights and never
            ' toggles the panel itself.
            If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
              _cfg.Fields.FilterPanelExpandButton.Highlight()
            Else
              _cfg.Fields.FilterPanelCollapseButton.Highlight()
            End If

            Return

          End If
          '==================================================================================


          '==================================================================================
          '* ALT+F
          '----------------------------------------------------------------------------------
          If (e.Alt And e.KeyCode = Keys.F) Then
            ' The shortcut acts only when the button is Editable, so a hidden or read-only Filter
            ' button cannot be triggered from the keyboard; the key is consumed by Return either
            ' way.
            If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
              .Fields.FilterPanelFilterButton.Select()
              ' Nothing is passed for sender and args because FilterButton_Click uses neither.
              .BusinessLogic.FilterButton_Click(Nothing, Nothing)
            End If
            Return
          End If
          '==================================================================================


          '==================================================================================
          '* ALT+L
          '----------------------------------------------------------------------------------
          If (e.Alt And e.KeyCode = Keys.L) Then

            ' Same rule as Alt+F: the clear action runs only when its button is Editable.
            If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
              .Fields.FilterPanelClearButton.Select()
              .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
            End If

            Return

          End If
          '==================================================================================


        End With

      Catch sdex As ScreenDataException

        ' ScreenDataException carries its own parameter text and user message, so it is recorded
        ' with more detail than a general exception.
        _cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex)

      Finally

        ' Finally also runs after a normal return, so an abort state set during this call is
        ' reported here.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

      End Try

    End Sub

    ''' <summary>
    ''' The grid is initialised lazily on first use. It is then reloaded only before the screen is
    ''' initialised, when the grid is dirty, or when the cached grid data is no longer valid;
    ''' otherwise the displayed rows are kept.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

      If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

      If (Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid) Then

        _cfg.DataBinder.Refresh_Grid()

        ' After a reload, the grid's dependency permission is set to Editable.
        _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Editable

      End If

    End Sub

    ''' <summary>
    ''' Dispatches on the grid button name; any name not listed is ignored.
    ''' </summary>
    Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)

      With _cfg.Fields

        Select Case buttonName

          Case "GRID_EDITPROJECTBUTTON"

            ' A row with no quality ID opens nothing.
            If row.Value(Fields.Grid_Columns.ProjectQualityID) Is Nothing Then Return

            App.MainForm.OpenScreen(GetType(TELRAREL.Main.Screens.Project.Details.Configuration),
                 New TELRAREL.Main.Screens.Project.Details.SpawnParameters With {.ProjectID = row.Value(Fields.Grid_Columns.ProjectID)}, False)

          Case "GRID_PROJECTQUALITY_NOTREQUIREDBUTTON"

            ' The Boolean result is not used here because the called method already shows errors
            ' and refreshes the screen.
            _cfg.BusinessLogic.ProjectQuality_NotRequired(row)

          Case "GRID_UNDOPROJECTQUALITY_NOTREQUIREDBUTTON"

            _cfg.BusinessLogic.UndoProjectQuality_NotRequired(row)
        End Select

      End With

    End Sub

    Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)

      With _cfg.Fields

        ' Double-click reuses the edit-project path only when the first dropdown menu item is
        ' Editable, or is ReadOnly and neither a data action nor modal; for example, a ReadOnly
        ' item with IsDataAction True makes double-click do nothing.
        If Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = PermissionType.Editable OrElse
            (Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso Not Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).IsDataAction AndAlso Not Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.IsModal) Then
          Grid_ButtonClick(sender, "GRID_EDITPROJECTBUTTON", row)
        End If

      End With

    End Sub

    ''' <summary>
    ''' Clears cached grid data and sets the flag that Refresh uses as IsContentShowing when the
    ''' filters are valid, so the grid is shown after the refresh.
    ''' </summary>
    Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

      With _cfg.Fields

        Grid_DATA.CacheItem = Nothing
        _cfg.IsFilterButtonClicked = True
        _cfg.Refresh()

      End With

    End Sub

    Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

      With _cfg.Fields

        Grid_DATA.CacheItem = Nothing
        ' New spawn parameters drop any filter value the screen was opened with.
        _cfg.SpawnParameters = New SpawnParameters

        ' The team member filter goes back to the current user.
        .QualityTeamMemberUIDFilterComboBox.SelectedValue = WFSV.CurrentUser.UserID
        ' With the flag False, Refresh hides the content once the screen is initialised, until
        ' Filter is pressed again.
        _cfg.IsFilterButtonClicked = False
        _cfg.Refresh()

      End With

    End Sub

    Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

      App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
      ' After collapsing, focus moves to the next tab stop after the first control in the content
      ' panel.
      _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)

    End Sub

    Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

      App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectFirstFilter()

    End Sub

    Public Sub QualityTeamMemberUIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

      Try

        With _cfg.Fields

          ' Valid filters make the Filter button visible; invalid ones hide it.
          If _cfg.DataBinder.Filters_IsValid Then

            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
          Else

            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
          End If

          Grid_DATA.CacheItem = Nothing

          ' Before initialisation, content visibility is left to Refresh. After it, any change of
          ' selection hides the results until Filter is pressed again.
          If _cfg.IsInitialised Then

            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)

          End If

        End With

      Catch sdex As ScreenDataException

        _cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex)

      Finally

        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

      End Try

    End Sub

    ''' <summary>
    ''' Asks for confirmation, then marks the row's quality assessment as not required with the
    ''' false flag. On failure, only non-validation errors are logged, but the user message is
    ''' always shown. The screen is refreshed whether the call succeeds or fails, and the method
    ''' returns True only on success; answering No returns False before the data layer is called.
    ''' </summary>
    Friend Function ProjectQuality_NotRequired(row As GridRow) As Boolean

      With _cfg.Fields

        '-----------------------------------------------------------------------------
        'Ask the user to confirm that they want to set Project as not required
        '-----------------------------------------------------------------------------
        Dim confirmMessage As String = "Are you sure you want to mark this Quality Assessment as not required?"

        If Not String.IsNullOrEmpty(confirmMessage) Then

          Dim dr As DialogResult = MessageBoxHelper.ShowYesNo(confirmMessage, False)

          If dr = DialogResult.No Then Return False

        End If
        '-----------------------------------------------------------------------------

        Dim procResult As ProcResult
        Dim flag As Boolean = True
        procResult = RENNONOR.DataLayer.ProjectQuality_NotRequired.Execute(row.Value(Fields.Grid_Columns.ProjectQualityID), False)

        If Not procResult.Success Then

          flag = False

          If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)

          MessageBoxHelper.ShowOK(procResult.UserErrorMessage)

        End If

        _cfg.Refresh()

        Return flag

      End With

    End Function

    ''' <summary>
    ''' Same flow as ProjectQuality_NotRequired but with no confirmation, passing True to reverse
    ''' the not-required mark; it returns False when the procedure fails.
    ''' </summary>
    Friend Function UndoProjectQuality_NotRequired(ByVal row As GridRow) As Boolean

      With _cfg.Fields

        Dim procResult As ProcResult
        Dim flag As Boolean = True
        procResult = RENNONOR.DataLayer.ProjectQuality_NotRequired.Execute(row.Value(Fields.Grid_Columns.ProjectQualityID), True)

        If Not procResult.Success Then

          flag = False

          If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)

          MessageBoxHelper.ShowOK(procResult.UserErrorMessage)

        End If

        _cfg.Refresh()

        Return flag

      End With

    End Function

  End Class

End Namespace
