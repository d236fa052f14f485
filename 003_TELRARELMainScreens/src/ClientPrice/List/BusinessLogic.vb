' Handles the user actions of a client price list screen: filter changes, the Filter and Clear
' buttons, grid row buttons, report export and keyboard shortcuts, all through the shared
' Configuration held in _cfg. Each filter change checks the filters to enable or disable the
' Filter button, drops the cached grid data, hides the content panel once the screen is
' initialised, and then calls RefreshState. RefreshState builds a State from whether cached grid
' data exists and uses it to gate the export button and the grid tab. Dialogs opened from here
' call _cfg.Refresh when they return a non-cancel result or report a row version validation, so
' the list reloads after edits. Errors in KeyDown, the filter handlers and RefreshState mark the
' screen for abort and hand it to MainForm.ScreenCriticalError.
Imports RalnoRo.Reporting.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Constants.View
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers.ScreenDataHelper
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Screens
Imports TELRAREL.Common.Helpers.FilterAutoPopulateHelper
Imports TELRAREL.Common.Helpers.GeneralHelpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Reports.ClientServiceFee.Excel

Namespace ClientPrice.List

  ''' <summary>
  ''' Holds no data of its own apart from the configuration and the last computed state; every
  ''' control and data access goes through _cfg.
  ''' </summary>
  Public Class BusinessLogic

#Region "declarations and properties"

    ''' <summary>
    ''' Set once in the constructor and gives access to Fields, DataBinder, Refresh and the abort
    ''' and close handling used by every handler below.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Replaced on each RefreshState call and stays Nothing until the first one runs.
    ''' </summary>
    Private _currentState As State

    ''' <summary>
    ''' Returns the state from the most recent RefreshState, so callers that read it before that
    ''' first call get Nothing.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State
      Get
        Return _currentState
      End Get
    End Property

#End Region

#Region "construction"

    Public Sub New(config As Configuration)

      _cfg = config

    End Sub

#End Region

#Region "public methods"

    ''' <summary>
    ''' Opens the editor dialog for a new price, seeded with the current client filter and project
    ''' type filter. The list refreshes when the dialog returns anything but Cancel, or when it
    ''' reports a row version validation even on Cancel. A plain cancel also returns focus to the
    ''' first filter, and a cancel with row version validation does both.
    ''' </summary>
    Public Sub ADDCLIENTPRICEBUTTON_Click(sender As Object, e As EventArgs)

      With _cfg.Fields

        Dim ret = App.MainForm.OpenDialog(GetType(TELRAREL.Main.Screens.ClientPrice.Editor.Configuration), New TELRAREL.Main.Screens.ClientPrice.Editor.SpawnParameters With {.ClientID = _cfg.Fields.ClientID, .ProjectTypeID = _cfg.Fields.ProjectTypeIDFilterComboBox.SelectedValue})
        If ret.Result <> DialogResult.Cancel OrElse ret.HasRowVersionValidation Then
          _cfg.Refresh()
        End If
        If ret.Result = DialogResult.Cancel Then
          _cfg.SelectFirstFilter()
        End If

      End With

    End Sub

    ''' <summary>
    ''' Builds the report from five current filter values (calendar year, client ID, project type,
    ''' tax contact and office) and opens it as Excel. A False return shows the helper's own error
    ''' message rather than raising.
    ''' </summary>
    Public Sub ExportReportButton_Click(sender As Object, e As EventArgs)

      With _cfg.Fields

        Try

          Dim helper = New ReportHelper(New Report(.CalendarYearFilterComboBox.SelectedValue, .ClientID, .ProjectTypeIDFilterComboBox.SelectedValue, .TaxContactUIDFilterComboBox.SelectedValue, .OfficeIDFilterComboBox.SelectedValue))

          If Not helper.OpenAsExcel() Then
            MessageBoxHelper.ShowOK(helper.ErrorMessage)
          End If

        Catch ex As CacheItemException

          ' A CacheItemException carries a message meant for the user, which is shown in place of
          ' the raw exception text. Both catch blocks log the exception with the method name
          ' first.
          MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ClientPrice\ClientPrice.List\BusinessLogic.vb", "ExportReportButton_Click")
          MessageBoxHelper.ShowOK(ex.UserErrorMessage)

        Catch ex As Exception

          ' Any other failure is shown as a generic export error followed by the exception
          ' message.
          MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ClientPrice\ClientPrice.List\BusinessLogic.vb", "ExportReportButton_Click")
          MessageBoxHelper.ShowOK("An error occurred while exporting the report:" & vbCrLf & vbCrLf & ex.Message)

        End Try

      End With

    End Sub

    ''' <summary>
    ''' Maps keyboard shortcuts onto the screen's buttons. Each recognised key exits after handling,
    ''' so no later check runs for it. Keys not listed fall through and do nothing.
    ''' </summary>
    Public Sub KeyDown(ByVal e As KeyEventArgs)

      Try

        With _cfg

          'fkeys, bypass
          If e.KeyCode = Keys.F11 Then Exit Sub
          If e.Alt And e.KeyCode = Keys.C Then Exit Sub

          'expand, collapse
          If e.KeyCode = Keys.F4 Then
            ' A zero width on the expanded filter column means the panel is collapsed, so F4
            ' highlights the expand button; any other width highlights the collapse button.
            If App.MainForm.ScreenDock.GetColumnByLayoutPanel(EXPANDED_FILTER_PANEL).Width = 0 Then
              _cfg.Fields.FilterPanelExpandButton.Highlight()
            Else
              _cfg.Fields.FilterPanelCollapseButton.Highlight()
            End If
            Exit Sub
          End If

          'Filter
          If e.Alt And e.KeyCode = Keys.F Then
            ' Only Access permission triggers the filter. Any other permission still consumes
            ' Alt+F through the Exit Sub below without acting.
            If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Access Then
              .Fields.FilterPanelFilterButton.Select()
              ' Calls the same handler the button uses, through the configuration's BusinessLogic,
              ' passing Nothing for sender and args because the handler never reads them.
              .BusinessLogic.FilterButton_Click(Nothing, Nothing)
            End If
            Exit Sub
          End If

          'Clear
          If e.Alt And e.KeyCode = Keys.L Then
            If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Access Then
              .Fields.FilterPanelClearButton.Select()
              .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
            End If
            Exit Sub
          End If

        End With

      Catch ex As ScreenDataException

        ' A ScreenDataException also supplies its parameter text and user message to the abort,
        ' while the generic catch passes only the exception and the logging details.
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage,, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ClientPrice\ClientPrice.List\BusinessLogic.vb", "KeyDown")

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex,,,,, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ClientPrice\ClientPrice.List\BusinessLogic.vb", "KeyDown")

      Finally

        ' Runs whether or not an exception was caught, so an abort flag that is already set also
        ' leads to the critical error handling.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

      End Try

    End Sub

    ''' <summary>
    ''' Initialises the grid the first time it is needed. It then reloads the grid when the screen
    ''' is not yet initialised, the grid is dirty, or the Grid_DATA cache is invalid, and grants the
    ''' grid Access dependency permission after each reload.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As EventArgs)

      If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

      If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then

        _cfg.DataBinder.Refresh_Grid()

        _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Access

      End If

    End Sub

    ''' <summary>
    ''' Dispatches by button name. Every case exits early when the row has no ClientPriceID, and a
    ''' name that matches no case does nothing.
    ''' </summary>
    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)

      With _cfg.Fields

        Select Case buttonName

          Case "GRID_EDITCLIENTPRICEBUTTON"
            If row(Fields.Grid_Columns.ClientPriceID) Is Nothing Then Exit Sub
            ' Opens the editor for the row's existing price. It uses the same refresh rule as the
            ' add button but does not refocus the filters on cancel.
            Dim ret = App.MainForm.OpenDialog(GetType(TELRAREL.Main.Screens.ClientPrice.Editor.Configuration), New TELRAREL.Main.Screens.ClientPrice.Editor.SpawnParameters With {.ClientPriceID = row(Fields.Grid_Columns.ClientPriceID)})
            If ret.Result <> DialogResult.Cancel OrElse ret.HasRowVersionValidation Then
              _cfg.Refresh()
            End If

          Case "GRID_VIEWENGAGEMENTLETTERBUTTON"
            If row(Fields.Grid_Columns.ClientPriceID) Is Nothing Then Exit Sub
            ' The row's calendar year and client open the engagement letter list as a separate
            ' screen, so this screen is not refreshed afterwards.
            App.MainForm.OpenScreen(GetType(TELRAREL.Main.Screens.EngagementLetter.List.Configuration), New TELRAREL.Main.Screens.EngagementLetter.List.SpawnParameters With {.CalendarYear = row(Fields.Grid_Columns.CalendarYear), .ClientID = row(Fields.Grid_Columns.ClientID)})

          Case "GRID_EDITCLIENTBUTTON"
            If row(Fields.Grid_Columns.ClientPriceID) Is Nothing Then Exit Sub
            App.MainForm.OpenScreen(GetType(TELRAREL.Main.Screens.Client.Details.Configuration), New TELRAREL.Main.Screens.Client.Details.SpawnParameters With {.ClientID = row(Fields.Grid_Columns.ClientID)})

          Case "GRID_VIEWPROJECTBUTTON"
            If row(Fields.Grid_Columns.ClientPriceID) Is Nothing Then Exit Sub
            ' Filters the project list by the row's TaxYearFrom. The next case differs only in
            ' using PrevTaxYearFrom.
            App.MainForm.OpenScreen(GetType(TELRAREL.Main.Screens.Project.List.Configuration), New TELRAREL.Main.Screens.Project.List.SpawnParameters With {.ClientID = row(Fields.Grid_Columns.ClientID), .FilterTaxYear = row(Fields.Grid_Columns.TaxYearFrom)})

          Case "GRID_VIEWPREVYEARPROJECTBUTTON"
            If row(Fields.Grid_Columns.ClientPriceID) Is Nothing Then Exit Sub
            App.MainForm.OpenScreen(GetType(TELRAREL.Main.Screens.Project.List.Configuration), New TELRAREL.Main.Screens.Project.List.SpawnParameters With {.ClientID = row(Fields.Grid_Columns.ClientID), .FilterTaxYear = row(Fields.Grid_Columns.PrevTaxYearFrom)})

        End Select

      End With

    End Sub

    ''' <summary>
    ''' AndAlso binds tighter than OrElse, so Access permission always opens the editor, while Write
    ''' permission opens it only when the edit button is neither a data action nor modal. For
    ''' example, Write on a data-action button ignores the double click.
    ''' </summary>
    Friend Sub Grid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)

      With _cfg.Fields

        If Fields.Grid_Columns.EditClientPriceButton.ControlPermissions.CurrentPermissionType = PermissionType.Access OrElse
           Fields.Grid_Columns.EditClientPriceButton.ControlPermissions.CurrentPermissionType = PermissionType.Write AndAlso Not Fields.Grid_Columns.EditClientPriceButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditClientPriceButton.ControlPermissions.IsModal Then
          Grid_ButtonClick(sender, "GRID_EDITCLIENTPRICEBUTTON", row)
        End If
      End With

    End Sub

    ''' <summary>
    ''' Clears the cache so Refresh must load fresh data, and marks the refresh as an explicit
    ''' filter run.
    ''' </summary>
    Public Sub FilterButton_Click(sender As Object, e As EventArgs)

      With _cfg.Fields

        Grid_DATA.CacheItem = Nothing

        _cfg.IsFilterButtonClicked = True
        _cfg.Refresh()

      End With

    End Sub

    ''' <summary>
    ''' Replaces the spawn parameters with a new instance so the values the screen was opened with
    ''' are no longer held, then clears every filter and refreshes with the filter flag off.
    ''' </summary>
    Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)

      With _cfg.Fields

        Grid_DATA.CacheItem = Nothing

        _cfg.SpawnParameters = New SpawnParameters

        .CalendarYearFilterComboBox.SelectedValue = Nothing
        .ClientID = Nothing
        .ClientIDFilterSelector.Value = Nothing
        ' Project type is reset to 0 instead of Nothing, unlike the other filters.
        .ProjectTypeIDFilterComboBox.SelectedValue = 0
        .TaxContactUIDFilterComboBox.SelectedValue = Nothing
        .OfficeIDFilterComboBox.SelectedValue = Nothing

        _cfg.IsFilterButtonClicked = False
        _cfg.Refresh()

      End With

    End Sub

    Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)

      App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
      ' Moves focus onward from the first control of the content panel, so the panel must hold at
      ' least one control.
      _cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CONTENT_PANEL).Controls(0))

    End Sub

    ''' <summary>
    ''' Opens the filter panel and puts focus on the first filter, the reverse of the collapse
    ''' handler.
    ''' </summary>
    Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)

      App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectFirstFilter()

    End Sub

    ''' <summary>
    ''' Opens the client selector with no client preselected and leaves both filter fields unchanged
    ''' on Cancel.
    ''' </summary>
    Public Sub ClientIDFilterSelector_Button_Click(sender As Object, e As EventArgs)

      With _cfg.Fields

        'launch the selector dialog
        Dim ret = App.MainForm.OpenDialog(GetType(TELRAREL.Main.Screens.Client.Selector.Configuration), New TELRAREL.Main.Screens.Client.Selector.SpawnParameters With {.ClientID = Nothing})

        'user clicked cancel, just exit
        If ret.Result = DialogResult.Cancel Then Exit Sub

        'user clicked ok, save the selected value to the filter field
        .ClientID = CType(ret.Fields, TELRAREL.Main.Screens.Client.Selector.Fields).ClientID
        ' The selector shows the client name, while the separately stored ClientID is the value
        ' that the add button and the export use.
        .ClientIDFilterSelector.Value = CType(ret.Fields, TELRAREL.Main.Screens.Client.Selector.Fields).ClientName

      End With

    End Sub

    ''' <summary>
    ''' Follows the shared filter change pattern and also copies the chosen year into CalendarYear
    ''' before the cache is cleared.
    ''' </summary>
    Public Sub CalendarYearFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

      Try

        With _cfg.Fields

          'update the filter button permissions based on the data binder
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Access
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.None
          End If

          CalendarYear = .CalendarYearFilterComboBox.SelectedValue 'update the helper to ensure the cache id is up to date for popups
          Grid_DATA.CacheItem = Nothing 'reset the cache

          ' Changes made before the screen is initialised leave the filter flag and the content
          ' panel alone. Later changes hide results that no longer match the filters.
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          ' The cache was just cleared, so GetState reports no grid data and the export button is
          ' disabled until the user filters again.
          RefreshState()

        End With

      Catch ex As ScreenDataException

        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage,, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ClientPrice\ClientPrice.List\BusinessLogic.vb", "CalendarYearFilterComboBox_SelectedValueChanged")

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex,,,,, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ClientPrice\ClientPrice.List\BusinessLogic.vb", "CalendarYearFilterComboBox_SelectedValueChanged")

      Finally

        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

      End Try

    End Sub

    ''' <summary>
    ''' Same steps as the calendar year handler except for the CalendarYear update, so typing in the
    ''' client selector also invalidates any shown results.
    ''' </summary>
    Public Sub ClientIDFilterSelector_TextChanged(sender As Object, e As EventArgs)

      Try

        With _cfg.Fields

          'update the filter button permissions based on the data binder
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Access
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.None
          End If

          Grid_DATA.CacheItem = Nothing 'reset the cache

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()

        End With

      Catch ex As ScreenDataException

        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage,, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ClientPrice\ClientPrice.List\BusinessLogic.vb", "ClientIDFilterSelector_TextChanged")

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex,,,,, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ClientPrice\ClientPrice.List\BusinessLogic.vb", "ClientIDFilterSelector_TextChanged")

      Finally

        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

      End Try

    End Sub

    ''' <summary>
    ''' Project type changes follow the shared pattern: check the filters, drop the cache, hide
    ''' stale results once initialised, and refresh the state.
    ''' </summary>
    Public Sub ProjectTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

      Try

        With _cfg.Fields

          'update the filter button permissions based on the data binder
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Access
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.None
          End If

          Grid_DATA.CacheItem = Nothing 'reset the cache

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()

        End With

      Catch ex As ScreenDataException

        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage,, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ClientPrice\ClientPrice.List\BusinessLogic.vb", "ProjectTypeIDFilterComboBox_SelectedValueChanged")

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex,,,,, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ClientPrice\ClientPrice.List\BusinessLogic.vb", "ProjectTypeIDFilterComboBox_SelectedValueChanged")

      Finally

        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

      End Try

    End Sub

    ''' <summary>
    ''' Tax contact changes run the same validation, cache reset and state refresh as the other
    ''' filter handlers.
    ''' </summary>
    Public Sub TaxContactUIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

      Try

        With _cfg.Fields

          'update the filter button permissions based on the data binder
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Access
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.None
          End If

          Grid_DATA.CacheItem = Nothing 'reset the cache

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()

        End With

      Catch ex As ScreenDataException

        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage,, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ClientPrice\ClientPrice.List\BusinessLogic.vb", "TaxContactUIDFilterComboBox_SelectedValueChanged")

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex,,,,, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ClientPrice\ClientPrice.List\BusinessLogic.vb", "TaxContactUIDFilterComboBox_SelectedValueChanged")

      Finally

        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

      End Try

    End Sub

    ''' <summary>
    ''' Office changes run the same validation, cache reset and state refresh as the other filter
    ''' handlers.
    ''' </summary>
    Public Sub OfficeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

      Try

        With _cfg.Fields

          'update the filter button permissions based on the data binder
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Access
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.None
          End If

          Grid_DATA.CacheItem = Nothing 'reset the cache

          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

          RefreshState()

        End With

      Catch ex As ScreenDataException

        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage,, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ClientPrice\ClientPrice.List\BusinessLogic.vb", "OfficeIDFilterComboBox_SelectedValueChanged")

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex,,,,, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ClientPrice\ClientPrice.List\BusinessLogic.vb", "OfficeIDFilterComboBox_SelectedValueChanged")

      Finally

        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

      End Try

    End Sub

#End Region

#Region "state management"

    ''' <summary>
    ''' HasNoGridData is True when there is no cache item or when IsEmpty reports its Data as empty.
    ''' For example, a filter that returned no rows still disables export.
    ''' </summary>
    Protected Function GetState() As State

      With _cfg.Fields

        Return New State(Grid_DATA.CacheItem Is Nothing OrElse IsEmpty(Grid_DATA.CacheItem.Data))

      End With

    End Function

    ''' <summary>
    ''' Resets both permission sets before applying the new state, so a None left over from an
    ''' earlier empty state does not persist once data arrives.
    ''' </summary>
    Public Sub RefreshState()

      Try

        With _cfg.Fields

          _currentState = GetState()

          .GridTab.ControlPermissions.ResetState()

          .ExportReportButton.ControlPermissions.ResetState()

          If _currentState.HasNoGridData Then
            ' The None state permission is set only in the empty case; otherwise the reset state
            ' stands.
            .ExportReportButton.ControlPermissions.StatePermissionType = PermissionType.None
          End If

          ' Applying after the state permission has been set makes the effective permission
          ' include it.
          .ExportReportButton.ControlPermissions.ApplyPermissionType()
          .GridTab.ControlPermissions.ApplyPermissionType()

        End With

      Catch ex As ScreenDataException

        ' Failures while refreshing state abort and close the screen in the same way as the event
        ' handlers.
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage,, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ClientPrice\ClientPrice.List\BusinessLogic.vb", "RefreshState")

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex,,,,, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ClientPrice\ClientPrice.List\BusinessLogic.vb", "RefreshState")

      Finally

        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

      End Try

    End Sub

#End Region

  End Class

End Namespace
