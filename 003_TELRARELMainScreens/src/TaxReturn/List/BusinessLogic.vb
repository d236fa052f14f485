' Drives the tax return list screen: it handles the add and export buttons, keyboard shortcuts,
' grid buttons and filter changes, and it recomputes which controls are enabled. Each handler
' works through the shared Configuration in _cfg. It reads filter controls from its Fields and
' reloads through DataBinder or Refresh. A filter change clears the shared Grid_DATA cache, hides
' the content panel once the screen is initialised and calls RefreshState, so export stays
' disabled until data is loaded again. KeyDown, the filter-changed handlers and RefreshState send
' failures to SetAbortAndClose, and their Finally blocks raise a critical screen error whenever
' the configuration carries the abort flag.
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common.Helpers


Namespace TaxReturn.List

''' <summary>
''' Keeps no data of its own beyond the configuration and the last computed State; filter values
''' live in _cfg.Fields and the grid rows live in the shared Grid_DATA cache.
''' </summary>
Public Class BusinessLogic

  ''' <summary>
  ''' Set once in the constructor and used by every handler for fields, data binding, refresh and
  ''' the abort flag.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  ''' <summary>
  ''' Assigned only in RefreshState, from GetState, and exposed read-only through CurrentState.
  ''' </summary>
  Private _currentState As State

  Friend ReadOnly Property CurrentState As State
    Get
      Return _currentState
    End Get
  End Property

  Public Sub New(config As Configuration)
    _cfg = config
  End Sub

#Region "User Button Press Logic"

  ''' <summary>
  ''' Opens the start editor with the client filter's ClientID. The list is refreshed unless the
  ''' dialog was cancelled, but it is refreshed even after a cancel if the dialog reports a row
  ''' version validation. The details screen then opens for any new TaxReturnID.
  ''' </summary>
  Sub ADDTAXRETURN_STARTBUTTON_Click(sender As Object, e As EventArgs)
    Dim fd = _cfg.Fields

    ' Open up the Tax Return Editor Dialog
    Dim result = App.MainForm.OpenDialog(GetType(TaxReturn_Start.Editor.Configuration),
                                     New TaxReturn_Start.Editor.SpawnParameters() With {
      .ClientID = _cfg.Fields.ClientID
    })

    ' The list shows the new return at once, as the other lists do after their dialogs.
    If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then _cfg.Refresh()

    ' The dialog's Fields are cast to the start editor's Fields even after a cancel, but the ID is
    ' read only when the result is not Cancel.
    Dim returnValues = CType(result.Fields, TaxReturn_Start.Editor.Fields)
    'Get the return value 
    'If the Result <> Cancel and we Actually have created something... Open the Details Screen
    If result.Result <> DialogResult.Cancel AndAlso returnValues.TaxReturnID.HasValue Then
      MainForm.OpenScreen(GetType(TaxReturn.Details.Configuration), New TaxReturn.Details.SpawnParameters() With {
        .TaxReturnID = returnValues.TaxReturnID
      }, False)
    End If

  End Sub

  ''' <summary>
  ''' Builds the Excel report from the current values of the status, tax year, type, office, front
  ''' loader and sales person filters, plus the stored ClientID.
  ''' </summary>
  Sub ExportReportButton_Click(sender As Object, e As EventArgs)
    Dim fd = _cfg.Fields

    Try
      Dim report As New RalnoRo.Reporting.Helpers.ReportHelper(
             New TELRAREL.Common.Reports.TaxReturn.Excel.Report(fd.FilterTaxReturnStatusIDFilterComboBox.SelectedValue,
                           fd.ClientID,
                           fd.TaxYearFilterComboBox.SelectedValue,
                           fd.TaxReturnTypeIDFilterComboBox.SelectedValue,
                           fd.OfficeIDFilterComboBox.SelectedValue,
                           fd.FrontLoaderUIDFilterComboBox.SelectedValue,
                           fd.SalesPersonUIDFilterComboBox.SelectedValue
                          ))

      ' OpenAsExcel reports a failure by returning False rather than throwing, so its ErrorMessage
      ' is shown and nothing is logged.
      If Not report.OpenAsExcel(Nothing, Nothing) Then

        'We don't have an error logged... its just possibly empty or disk permissions etc.
        MessageBoxHelper.ShowOK(report.ErrorMessage, False)
      End If


    Catch ex As CacheItemException
      ' A CacheItemException carries its own user message, which is shown as is. Any other
      ' exception gets a generic prefix followed by its raw message. Both kinds are logged first.
      MainForm.LogCustomMethodException(ex)
      MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
      Exit Sub
    Catch ex As Exception
      MainForm.LogCustomMethodException(ex)
      MessageBoxHelper.ShowOK("An error occurred while exporting the report:" & vbNewLine & _
                              vbNewLine & _
                              ex.Message, False)
      Exit Sub
    End Try

  End Sub

#End Region

#Region "OnScreen Accelerators"

  ''' <summary>
  ''' Screen shortcuts. F11 and Alt+C are swallowed, F4 toggles the filter panel, and Alt+F and
  ''' Alt+L run the filter and clear handlers only when the matching button currently has Edit
  ''' permission.
  ''' </summary>
  Public Sub KeyDown(e As KeyEventArgs)
    Try
      Dim cfg = _cfg

      ' These return before the shortcut checks below, so neither key combination triggers
      ' anything on this screen.
      If e.KeyCode = Keys.F11 Then
        Exit Sub
      End If
      If e.Alt And e.KeyCode = Keys.C Then
        Exit Sub
      End If
      '1) Filter Panel ShortCut (F4) - EXPAND / COLLAPSE
      If e.KeyCode = Keys.F4 Then           'f4
        ' A zero-width expanded filter column means the panel is collapsed, so F4 highlights the
        ' expand button. Otherwise it highlights the collapse button.
        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
          _cfg.Fields.FilterPanelExpandButton.Highlight()
        Else
          _cfg.Fields.FilterPanelCollapseButton.Highlight()
        End If
        Exit Sub
      End If
      '2) Filter Panel ShortCut (Alt-F) - APPLY FILTERS
      If e.Alt And e.KeyCode = Keys.F Then 'Alt-F
        ' The shortcut follows the button's current permission. The filter-changed handlers lower
        ' its modal permission to None while the filters are invalid, and in that case Alt+F does
        ' nothing but still returns.
        If cfg.Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then
          ' Focus moves to the button before its handler runs, as if the user had clicked it.
          cfg.Fields.FilterPanelFilterButton.Select()
          cfg.BusinessLogic.FilterButton_Click(Nothing, Nothing)
        End If
        Exit Sub
      End If
      '3) Filter Panel ShortCut (Alt-L) - CLEAR FILTERS
      If e.Alt And e.KeyCode = Keys.L Then 'alt-L
        If cfg.Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then
          cfg.Fields.FilterPanelClearButton.Select()
          cfg.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
        End If
        Exit Sub
      End If

    Catch svcEx As ScreenDataException
      ' A ScreenDataException supplies its message, parameter text and user message. Any other
      ' exception passes only itself.
      _cfg.SetAbortAndClose(svcEx, svcEx.Message, svcEx.ParameterText, svcEx.UserErrorMessage, Nothing)
      Exit Sub
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
      Exit Sub
    Finally
      ' Finally runs on every path, including the Exit Sub lines. Because it checks the
      ' configuration's flag, it also fires when the flag was already set before this call.
      If (_cfg.IsAbortAndClose) Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub


#End Region

#Region "Tab and Grid Related"

  ''' <summary>
  ''' Initialises the grid once, then reloads it only when the screen is not yet initialised, the
  ''' grid is dirty, or the cached grid data is not valid. Switching back to the tab with valid,
  ''' clean data costs nothing.
  ''' </summary>
  Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

    If Not _cfg.Fields.Grid.IsInitialised Then
      _cfg.Fields.Grid.Initialise()
    End If

    Dim needsRefresh = Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid()
    If needsRefresh Then
      _cfg.DataBinder.Refresh_Grid()

      '(Permission type must not be set to none at this point, otherwise the values will not be set)
      _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Edit

    End If
  End Sub

  ''' <summary>
  ''' Main button dispatcher for all grids on this screen.
  ''' </summary>
  ''' <param name="sender">The object triggering the ButtonClick event (usually the grid).</param>
  ''' <param name="buttonName">Name of the button clicked.</param>
  ''' <param name="row">The row clicked.</param>
  ''' <remarks></remarks>
  Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)
    Dim fd = _cfg.Fields

    ' Both buttons open a details screen keyed by the row's TaxReturnID: one the file details, the
    ' other the return details. Rows without an ID are ignored, and unknown button names fall
    ' through with no effect.
    Select Case buttonName
      Case "GRID_EDITTAXRETURNFILEBUTTON"
        If row.Value(Fields.Grid_Columns.TaxReturnID) IsNot Nothing Then

          'Hook through for the Edit Button. This will open the Editor of the type which is used
          App.MainForm.OpenScreen(GetType(TaxReturnFile.Details.Configuration), New TaxReturnFile.Details.SpawnParameters() With {.TaxReturnID = row.Value(Fields.Grid_Columns.TaxReturnID)}, False)

        End If
      Case "GRID_EDITTAXRETURNBUTTON"
        If row.Value(Fields.Grid_Columns.TaxReturnID) IsNot Nothing Then

          'Hook through for the Edit Button. This will open the Editor of the type which is used
          App.MainForm.OpenScreen(GetType(TaxReturn.Details.Configuration), New TaxReturn.Details.SpawnParameters() With {.TaxReturnID = row.Value(Fields.Grid_Columns.TaxReturnID)}, False)

        End If
    End Select

  End Sub

  ''' <summary>
  ''' A double click acts as the edit button when that button has Edit permission. It also does so
  ''' with Create permission if the button is neither a data action nor modal. For example, Create
  ''' combined with a data action opens nothing.
  ''' </summary>
  Friend Sub Grid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
    Dim fd = _cfg.Fields

    If (Fields.Grid_Columns.EditTaxReturnButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit) OrElse
       (Fields.Grid_Columns.EditTaxReturnButton.ControlPermissions.CurrentPermissionType = PermissionType.Create AndAlso Not Fields.Grid_Columns.EditTaxReturnButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditTaxReturnButton.ControlPermissions.IsModal) Then
      Grid_ButtonClick(sender, "GRID_EDITTAXRETURNBUTTON", row)
    End If

  End Sub


  ''' <summary>
  ''' Clearing the cache makes the next grid refresh fetch fresh rows. The flag is set before
  ''' Refresh, so anything Refresh reads from it sees True.
  ''' </summary>
  Public Sub FilterButton_Click(sender As Object, e As EventArgs)
    Dim fd = _cfg.Fields

    Grid_DATA.CacheItem = Nothing

    _cfg.IsFilterButtonClicked = True
    _cfg.Refresh()

  End Sub

  ''' <summary>
  ''' Resets every filter to empty and drops the spawn parameters the screen was opened with, so
  ''' filters supplied at spawn time no longer apply. The flag is set to False before Refresh.
  ''' </summary>
  Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
    Dim fd = _cfg.Fields

    Grid_DATA.CacheItem = Nothing

    _cfg.SpawnParameters = New SpawnParameters()

    fd.FilterTaxReturnStatusIDFilterComboBox.SelectedValue = -1
    ' The stored ClientID and the selector's displayed name are cleared together, the same pair
    ' that ClientIDFilterSelector_Button_Click sets.
    fd.ClientID = Nothing
    fd.ClientIDFilterSelector.Value = Nothing
    fd.TaxYearFilterComboBox.SelectedValue = Nothing
    fd.TaxReturnTypeIDFilterComboBox.SelectedValue = Nothing
    fd.OfficeIDFilterComboBox.SelectedValue = Nothing
    fd.FrontLoaderUIDFilterComboBox.SelectedValue = Nothing
    fd.SalesPersonUIDFilterComboBox.SelectedValue = Nothing
    _cfg.IsFilterButtonClicked = False
    _cfg.Refresh()

  End Sub

  ''' <summary>
  ''' After collapsing, focus moves to the first control of the content panel. The cast expects that
  ''' panel to be a TableLayoutPanel with at least one control.
  ''' </summary>
  Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
    App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

    _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls.Item(0), True)
  End Sub

  Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
    ' After expanding, focus goes to the first filter so typing can continue there.
    App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
    _cfg.SelectFirstFilter()

  End Sub

  ''' <summary>
  ''' Opens the client selector with no preselected client. On any result other than Cancel, it
  ''' copies back both the ID used for filtering and the name shown in the selector.
  ''' </summary>
  Public Sub ClientIDFilterSelector_Button_Click(sender As Object, e As EventArgs)
    Dim fd = _cfg.Fields

    Dim result = App.MainForm.OpenDialog(GetType(Client.Selector.Configuration), New Client.Selector.SpawnParameters() With {.ClientID = Nothing})

    If result.Result <> DialogResult.Cancel Then 'If not cancel
      fd.ClientID = CType(result.Fields, Client.Selector.Fields).ClientID
      fd.ClientIDFilterSelector.Value = CType(result.Fields, Client.Selector.Fields).ClientName

    End If


  End Sub

#End Region

#Region "FILTER VALUE CHANGED"

  ''' <summary>
  ''' Enables the filter button only while DataBinder reports valid filters. It then discards the
  ''' cached rows, and once the screen is initialised it clears the filter-clicked flag and hides
  ''' the content. RefreshState then disables export, because the cache is now empty.
  ''' </summary>
  Public Sub FilterTaxReturnStatusIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      Dim fd = _cfg.Fields

      If _cfg.DataBinder.Filters_IsValid Then
        fd.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
      Else
        fd.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.None
      End If

      'Tearing down the existing Grid Data
      Grid_DATA.CacheItem = Nothing

      ' During screen set-up, IsInitialised is false, so the content panel and flag are left
      ' untouched while initial values arrive.
      If _cfg.IsInitialised() Then
        _cfg.IsFilterButtonClicked = False
        _cfg.SetContentPanelVisibility(False)
      End If

      RefreshState()

    Catch svcEx As ScreenDataException
      _cfg.SetAbortAndClose(svcEx, svcEx.Message, svcEx.ParameterText, svcEx.UserErrorMessage, Nothing)
      Exit Sub
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
      Exit Sub
    Finally
      If (_cfg.IsAbortAndClose) Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Same sequence as the status filter handler, triggered by the client selector's text.
  ''' </summary>
  Public Sub ClientIDFilterSelector_TextChanged(sender As Object, e As EventArgs)
    Try
      Dim fd = _cfg.Fields

      If _cfg.DataBinder.Filters_IsValid Then
        fd.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
      Else
        fd.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.None
      End If

      'Tearing down the existing Grid Data
      Grid_DATA.CacheItem = Nothing

      If _cfg.IsInitialised() Then
        _cfg.IsFilterButtonClicked = False
        _cfg.SetContentPanelVisibility(False)
      End If

      RefreshState()

    Catch svcEx As ScreenDataException
      _cfg.SetAbortAndClose(svcEx, svcEx.Message, svcEx.ParameterText, svcEx.UserErrorMessage, Nothing)
      Exit Sub
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
      Exit Sub
    Finally
      If (_cfg.IsAbortAndClose) Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Same sequence as the status filter handler, for the tax year filter.
  ''' </summary>
  Public Sub TaxYearFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      Dim fd = _cfg.Fields

      If _cfg.DataBinder.Filters_IsValid Then
        fd.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
      Else
        fd.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.None
      End If

      'Tearing down the existing Grid Data
      Grid_DATA.CacheItem = Nothing

      If _cfg.IsInitialised() Then
        _cfg.IsFilterButtonClicked = False
        _cfg.SetContentPanelVisibility(False)
      End If

      RefreshState()

    Catch svcEx As ScreenDataException
      _cfg.SetAbortAndClose(svcEx, svcEx.Message, svcEx.ParameterText, svcEx.UserErrorMessage, Nothing)
      Exit Sub
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
      Exit Sub
    Finally
      If (_cfg.IsAbortAndClose) Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Same sequence as the status filter handler, for the tax return type filter.
  ''' </summary>
  Public Sub TaxReturnTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      Dim fd = _cfg.Fields

      If _cfg.DataBinder.Filters_IsValid Then
        fd.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
      Else
        fd.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.None
      End If

      'Tearing down the existing Grid Data
      Grid_DATA.CacheItem = Nothing

      If _cfg.IsInitialised() Then
        _cfg.IsFilterButtonClicked = False
        _cfg.SetContentPanelVisibility(False)
      End If

      RefreshState()

    Catch svcEx As ScreenDataException
      _cfg.SetAbortAndClose(svcEx, svcEx.Message, svcEx.ParameterText, svcEx.UserErrorMessage, Nothing)
      Exit Sub
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
      Exit Sub
    Finally
      If (_cfg.IsAbortAndClose) Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Same sequence as the status filter handler, for the office filter.
  ''' </summary>
  Public Sub OfficeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      Dim fd = _cfg.Fields

      If _cfg.DataBinder.Filters_IsValid Then
        fd.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
      Else
        fd.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.None
      End If

      'Tearing down the existing Grid Data
      Grid_DATA.CacheItem = Nothing

      If _cfg.IsInitialised() Then
        _cfg.IsFilterButtonClicked = False
        _cfg.SetContentPanelVisibility(False)
      End If

      RefreshState()

    Catch svcEx As ScreenDataException
      _cfg.SetAbortAndClose(svcEx, svcEx.Message, svcEx.ParameterText, svcEx.UserErrorMessage, Nothing)
      Exit Sub
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
      Exit Sub
    Finally
      If (_cfg.IsAbortAndClose) Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Same sequence as the status filter handler, for the front loader filter.
  ''' </summary>
  Public Sub FrontLoaderUIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      Dim fd = _cfg.Fields

      If _cfg.DataBinder.Filters_IsValid Then
        fd.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
      Else
        fd.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.None
      End If

      'Tearing down the existing Grid Data
      Grid_DATA.CacheItem = Nothing

      If _cfg.IsInitialised() Then
        _cfg.IsFilterButtonClicked = False
        _cfg.SetContentPanelVisibility(False)
      End If

      RefreshState()

    Catch svcEx As ScreenDataException
      _cfg.SetAbortAndClose(svcEx, svcEx.Message, svcEx.ParameterText, svcEx.UserErrorMessage, Nothing)
      Exit Sub
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
      Exit Sub
    Finally
      If (_cfg.IsAbortAndClose) Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Same sequence as the status filter handler, for the sales person filter.
  ''' </summary>
  Public Sub SalesPersonUIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      Dim fd = _cfg.Fields

      If _cfg.DataBinder.Filters_IsValid Then
        fd.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
      Else
        fd.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.None
      End If

      'Tearing down the existing Grid Data
      Grid_DATA.CacheItem = Nothing

      If _cfg.IsInitialised() Then
        _cfg.IsFilterButtonClicked = False
        _cfg.SetContentPanelVisibility(False)
      End If

      RefreshState()

    Catch svcEx As ScreenDataException
      _cfg.SetAbortAndClose(svcEx, svcEx.Message, svcEx.ParameterText, svcEx.UserErrorMessage, Nothing)
      Exit Sub
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
      Exit Sub
    Finally
      If (_cfg.IsAbortAndClose) Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub


#End Region

#Region "Permissions and State Handling"

  ''' <summary>
  ''' The single flag given to State is true when there is no cache item, or when
  ''' GeneralHelpers.IsEmpty finds its Data empty. Right after any filter change it is therefore
  ''' true.
  ''' </summary>
  Protected Function GetState() As State
    Dim fd = _cfg.Fields

    Return New State(Grid_DATA.CacheItem Is Nothing OrElse TELRAREL.Common.Helpers.GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))

  End Function

  ''' <summary>
  ''' Recomputes control availability in three ordered steps. Both controls are reset first, so the
  ''' result starts from the reset values rather than the previous call's outcome. The state rule
  ''' comes next, and applying comes last so it sees that rule. With no grid data, export gets None;
  ''' the grid tab is only reset and reapplied.
  ''' </summary>
  Public Sub RefreshState()
    Try
      Dim fd = _cfg.Fields

      _currentState = GetState()

      '1. Reset permission state - prepare to re-sort them out based on current control state
      fd.GridTab.ControlPermissions.ResetState()
      fd.ExportReportButton.ControlPermissions.ResetState()

      '2. Change state of individual controls
      If _currentState.HasNoGridData Then
        ' Only the no-data case is handled. When data exists, the export button keeps whatever
        ' permission the reset left it.
        fd.ExportReportButton.ControlPermissions.StatePermissionType = PermissionType.None
      End If

      '3. Apply permissions to controls
      fd.ExportReportButton.ControlPermissions.ApplyPermissionType()
      fd.GridTab.ControlPermissions.ApplyPermissionType()

    Catch svcEx As ScreenDataException
      _cfg.SetAbortAndClose(svcEx, svcEx.Message, svcEx.ParameterText, svcEx.UserErrorMessage, Nothing)
      Exit Sub
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
      Exit Sub
    Finally
      If (_cfg.IsAbortAndClose) Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

#End Region

End Class

End Namespace
