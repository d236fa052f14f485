' Handles user actions on an engagement-letter list screen: keyboard shortcuts, the filter-panel
' buttons, changes to the filter controls, and the grid's row buttons and double-click. All state
' is reached through the Configuration held in _cfg, which supplies Fields, DataBinder,
' CustomMethods, SpawnParameters, the IsFilterButtonClicked flag and Refresh. A change to any
' filter clears the cached grid data and, once the screen is initialised, clears the clicked flag
' and hides the content panel; the Filter button sets the flag again and refreshes. Each row
' action runs a data-layer procedure keyed by the row's EngagementLetterID, shows any failure
' message, then refreshes whatever the outcome. The key handler and the filter-change handlers
' send exceptions to SetAbortAndClose and then to the screen's critical-error path.
Imports TELRAREL.Main.Screens.EngagementLetter.List
Imports TELRAREL.Common
Imports TELRAREL.Main.Screens.Common
Imports TELRAREL.Common.Interfaces
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.DAL.Framework
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security

Namespace EngagementLetter.List
  ''' <summary>
  ''' Holds no state of its own beyond the configuration, so every handler reads and writes screen
  ''' state through _cfg.
  ''' </summary>
  Public Class BusinessLogic

    ''' <summary>
    ''' Set once in the constructor and shared with the configuration's other parts (Fields,
    ''' DataBinder, CustomMethods), so changes made here are seen by them and the reverse.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(ByVal config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' Checks shortcuts in order and stops at the first match; F11 and Alt+C are swallowed with no
    ''' action, and any key not listed falls through unhandled.
    ''' </summary>
    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
      Try
        With _cfg
          If e.KeyCode() = Windows.Forms.Keys.F11 Then
            Exit Sub
          End If
          If e.Alt And e.KeyCode() = Windows.Forms.Keys.C Then
            Exit Sub
          End If
          ' F4 does not toggle the panel itself, it only highlights the button that would: a
          ' filter column of width 0 means the panel is collapsed, so Expand is highlighted; any
          ' other width highlights Collapse.
          If e.KeyCode() = Windows.Forms.Keys.F4 Then
            With App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL)
              If .Width = 0 Then
                _cfg.Fields.FilterPanelExpandButton.Highlight()
              Else
                _cfg.Fields.FilterPanelCollapseButton.Highlight()
              End If
            End With
            Exit Sub
          End If
          ' Alt+F and Alt+L act only when the target button's current permission is ALLOW; under
          ' READONLY or DENIED the shortcut is consumed but nothing runs.
          If e.Alt And e.KeyCode = Windows.Forms.Keys.F Then
            With .Fields.FilterPanelFilterButton
              If .ControlPermissions.CurrentPermissionType = PermissionType.ALLOW Then
                .Select()
                ' Passing Nothing for sender and e works because the click handlers read neither
                ' argument.
                _cfg.BusinessLogic.FilterButton_Click(Nothing, Nothing)
              End If
            End With
            Exit Sub
          End If
          If e.Alt And e.KeyCode = Windows.Forms.Keys.L Then
            With .Fields.FilterPanelClearButton
              If .ControlPermissions.CurrentPermissionType = PermissionType.ALLOW Then
                .Select()
                _cfg.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
              End If
            End With
            Exit Sub
          End If
        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
      Finally
        ' This runs whether or not this call threw, so an abort flag already set on the
        ' configuration also leads to the critical-error path here.
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' The grid is initialised lazily, once. It is reloaded only when the screen is not yet
    ''' initialised, the grid is dirty, or the cached grid data is not valid. The optional
    ''' parameters let it be called directly or wired as an event handler.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(Optional ByVal sender As Object = Nothing, Optional ByVal e As System.EventArgs = Nothing)
      If Not _cfg.Fields.Grid.IsInitialised Then
        _cfg.Fields.Grid.Initialise()
      End If
      If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
        _cfg.DataBinder.Refresh_Grid()
        ' Enables the grid through its dependency permission only after a reload, so a grid that
        ' has never been loaded stays in its earlier permission state.
        _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.ALLOW
      End If
    End Sub

    ''' <summary>
    ''' Dispatches on the exact button-name string; a name not listed here is silently ignored, so
    ''' renamed grid buttons must be renamed here too.
    ''' </summary>
    Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)
      With _cfg.Fields
        Select Case buttonName
          Case "GRID_EDITCLIENTBUTTON"
            ' Opening the client or price screens is guarded by a non-empty EngagementLetterID
            ' even though only ClientID (and CalendarYear) are passed on.
            If row.Value(Fields.Grid_Columns.EngagementLetterID) IsNot Nothing Then
              App.MainForm.OpenScreen(GetType(Client.Details.Configuration), New Client.Details.SpawnParameters() With
                      {
                        .ClientID = row.Value(Fields.Grid_Columns.ClientID)
                  }, False)
            End If
          Case "GRID_VIEWCLIENTPRICEBUTTON"
            If row.Value(Fields.Grid_Columns.EngagementLetterID) IsNot Nothing Then
              App.MainForm.OpenScreen(GetType(ClientPrice.List.Configuration), New ClientPrice.List.SpawnParameters() With
                      {
                        .CalendarYear = row.Value(Fields.Grid_Columns.CalendarYear),
                        .ClientID = row.Value(Fields.Grid_Columns.ClientID)
                      }, False)
            End If
          Case "GRID_EDITENGAGEMENTLETTERBUTTON"
            If row.Value(Fields.Grid_Columns.EngagementLetterID) IsNot Nothing Then
              Dim result As RalnoRo.WinForms.Layout.Screens.ScreenResult = App.MainForm.OpenDialog(GetType(TELRAREL.Main.Screens.EngagementLetter.Editor.Configuration), New TELRAREL.Main.Screens.EngagementLetter.Editor.SpawnParameters() With
                  {.EngagementLetterID = row.Value(Fields.Grid_Columns.EngagementLetterID)})
              ' Refreshes on any result except Cancel, and also after a Cancel if the dialog
              ' flagged row-version validation, so the list reflects data changed elsewhere.
              If result.Result() <> Windows.Forms.DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                _cfg.Refresh()
              End If
            End If
          ' Both the mark and the undo buttons call the same method; the direction comes from the
          ' row's current IsReadyToSend value, which the procedure receives.
          Case "GRID_READYTOSENDBUTTON"
            _cfg.BusinessLogic.MarkAsReadyToSend(row)
          Case "GRID_UNDOREADYTOSENDBUTTON"
            _cfg.BusinessLogic.MarkAsReadyToSend(row)
          ' As above, one method serves both Not Required buttons, with the row's IsNotRequired
          ' value passed through.
          Case "GRID_NOTREQUIREDBUTTON"
            _cfg.BusinessLogic.MarkAsNotRequired(row)
          Case "GRID_UNDONOTREQUIREDBUTTON"
            _cfg.BusinessLogic.MarkAsNotRequired(row)
          Case "GRID_EMAILENGAGEMENTLETTERBUTTON"
            _cfg.BusinessLogic.SendEngagementLetterEmail(row)
          Case "GRID_ACCEPTEDBUTTON"
            _cfg.BusinessLogic.MarkAsAccepted(row)
          Case "GRID_DECLINEDBUTTON"
            _cfg.BusinessLogic.MarkAsDeclined(row)
          Case "GRID_RESENDENGAGEMENTLETTERTERMSBUTTON"
            _cfg.BusinessLogic.ResendEngagementLetterTerms(row)
        End Select
      End With
    End Sub

    ''' <summary>
    ''' Double-click opens the editor only if the drop-down's third menu item (index 2) permits it:
    ''' ALLOW always does, while READONLY does only when that item is neither a data action nor
    ''' modal. For example, READONLY with IsDataAction True blocks the double-click.
    ''' </summary>
    Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As GridRow)
      With _cfg.Fields
        If Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(2).ControlPermissions.CurrentPermissionType() = PermissionType.ALLOW _
              OrElse (Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(2).ControlPermissions.CurrentPermissionType() = PermissionType.READONLY _
              AndAlso Not Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(2).IsDataAction AndAlso Not Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(2).ControlPermissions.IsModal) Then
          Grid_ButtonClick(sender, "GRID_EDITENGAGEMENTLETTERBUTTON", row)
        End If
      End With
    End Sub

    ''' <summary>
    ''' Clears the cache and marks the filter as applied before Refresh, so the refresh runs with
    ''' IsFilterButtonClicked True.
    ''' </summary>
    Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
      With _cfg.Fields
        Grid_DATA.CacheItem = Nothing
        _cfg.IsFilterButtonClicked = True
        _cfg.Refresh()
      End With
    End Sub

    ''' <summary>
    ''' Replaces the spawn parameters with new defaults and blanks every filter control, then
    ''' refreshes with the clicked flag False.
    ''' </summary>
    Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
      With _cfg.Fields
        Grid_DATA.CacheItem = Nothing
        _cfg.SpawnParameters = New SpawnParameters()

        .CalendarYearFilterComboBox.SelectedValue = Nothing
        ' ClientID is stored apart from the selector's displayed name (both are set in
        ' ClientIDFilterSelector_Button_Click), so both must be cleared.
        .ClientID = Nothing
        .ClientIDFilterSelector.Value = Nothing
        .TaxContactUIDFilterComboBox.SelectedValue = Nothing
        .AdminUIDFilterComboBox.SelectedValue = Nothing
        .FilterEngagementLetterStatusIDFilterComboBox.SelectedValue = Nothing

        _cfg.IsFilterButtonClicked = False
        _cfg.Refresh()
      End With
    End Sub

    Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
      App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
      ' Moves focus to the first control in the content panel; DirectCast throws if that panel is
      ' not a TableLayoutPanel, and Controls(0) requires it to hold at least one control.
      _cfg.SelectNextControl(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), Windows.Forms.TableLayoutPanel).Controls(0), True)
    End Sub

    Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
      App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectFirstFilter()
    End Sub

    ''' <summary>
    ''' Opens the client selector with no preselected client; on any result other than Cancel, the
    ''' chosen ID and the displayed name are copied together from the dialog's fields.
    ''' </summary>
    Public Sub ClientIDFilterSelector_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs)
      With _cfg.Fields
        Dim result As RalnoRo.WinForms.Layout.Screens.ScreenResult = App.MainForm.OpenDialog(GetType(TELRAREL.Main.Screens.Client.Selector.Configuration), New TELRAREL.Main.Screens.Client.Selector.SpawnParameters() With
                 {.ClientID = Nothing})
        If result.Result() <> Windows.Forms.DialogResult.Cancel Then
          .ClientID = CType(result.Fields, TELRAREL.Main.Screens.Client.Selector.Fields).ClientID
          .ClientIDFilterSelector.Value = CType(result.Fields, TELRAREL.Main.Screens.Client.Selector.Fields).ClientName
        End If
      End With
    End Sub

    ''' <summary>
    ''' Re-validates all filters and enables or disables the Filter button through its modal
    ''' permission, so one invalid filter blocks filtering even if this value is valid.
    ''' </summary>
    Public Sub CalendarYearFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid() Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ALLOW
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DENIED
          End If

          ' Only the calendar year is passed to FilterAutoPopulateHelper; the other filter
          ' handlers do not update it.
          FilterAutoPopulateHelper.CalendarYear = .CalendarYearFilterComboBox.SelectedValue

          Grid_DATA.CacheItem = Nothing
          ' Before the screen is initialised only validity and the cache are updated; after that,
          ' any change also clears the clicked flag and hides the results panel.
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Same validation, cache and visibility steps as the calendar-year handler, run whenever the
    ''' client selector's text changes, including when it is set from code.
    ''' </summary>
    Public Sub ClientIDFilterSelector_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid() Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ALLOW
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DENIED
          End If

          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Same steps as the other filter handlers, for the tax contact filter.
    ''' </summary>
    Public Sub TaxContactUIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid() Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ALLOW
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DENIED
          End If

          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Same steps as the other filter handlers, for the admin filter.
    ''' </summary>
    Public Sub AdminUIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid() Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ALLOW
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DENIED
          End If

          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Same steps as the other filter handlers, for the status filter.
    ''' </summary>
    Public Sub FilterEngagementLetterStatusIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid() Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ALLOW
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DENIED
          End If

          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Asks for confirmation first; answering No returns False without calling the data layer or
    ''' refreshing. Otherwise it returns the procedure's success.
    ''' </summary>
    Friend Function MarkAsAccepted(ByVal row As GridRow) As Boolean
      With _cfg.Fields
        ' The two vbNewLine values put a blank line between the question and the note about the
        ' emailed terms.
        Dim questionText As String = String.Format("Are you sure you want to mark this letter as Accepted?{0}{1}Terms of Business and Engagement Information will be emailed to the client.", vbNewLine, vbNewLine)
        ' The question text is a non-empty constant, so the guard always passes and the prompt is
        ' always shown.
        If Not String.IsNullOrEmpty(questionText) AndAlso MessageBoxHelper.ShowYesNo(questionText, False) = Windows.Forms.DialogResult.No Then
          Return False
        End If
        Dim procResults As ProcResult = Nothing
        Dim isValid As Boolean = True

        procResults = Helpers.RENNONOR.DataLayer.EngagementLetter_Accepted.Execute(row.Value(Fields.Grid_Columns.EngagementLetterID))

        If Not procResults.Success Then
          isValid = False
          ' Every failure shows its user message, but only failures that are not validation
          ' failures are also logged.
          If procResults.IsNotValidation Then MainForm.LogScreenProcResultError(procResults)
          MessageBoxHelper.ShowOK(procResults.UserErrorMessage(Nothing, Nothing), False)
        End If
        ' Refreshes after both success and failure so the grid shows the letter's current state
        ' from the database.
        _cfg.Refresh()
        Return isValid
      End With
    End Function

    ''' <summary>
    ''' Same confirm, execute, report and refresh sequence as MarkAsAccepted, using the Declined
    ''' procedure.
    ''' </summary>
    Friend Function MarkAsDeclined(ByVal row As GridRow) As Boolean
      With _cfg.Fields
        Dim questionText As String = "Are you sure you want to mark this letter as Declined?"
        If Not String.IsNullOrEmpty(questionText) AndAlso MessageBoxHelper.ShowYesNo(questionText, False) = Windows.Forms.DialogResult.No Then
          Return False
        End If
        Dim procResults As ProcResult = Nothing
        Dim isValid As Boolean = True

        procResults = Helpers.RENNONOR.DataLayer.EngagementLetter_Declined.Execute(row.Value(Fields.Grid_Columns.EngagementLetterID))

        If Not procResults.Success Then
          isValid = False
          If procResults.IsNotValidation Then MainForm.LogScreenProcResultError(procResults)
          MessageBoxHelper.ShowOK(procResults.UserErrorMessage(Nothing, Nothing), False)
        End If
        _cfg.Refresh()
        Return isValid
      End With
    End Function

    ''' <summary>
    ''' Runs without confirmation. It passes the row's current IsNotRequired value so the procedure
    ''' can apply or undo; CBool turns a Nothing cell into False.
    ''' </summary>
    Friend Function MarkAsNotRequired(ByVal row As GridRow) As Boolean
      With _cfg.Fields
        Dim procResults As ProcResult = Nothing
        Dim isValid As Boolean = True

        procResults = Helpers.RENNONOR.DataLayer.EngagementLetter_NotRequired.Execute(row.Value(Fields.Grid_Columns.EngagementLetterID), CBool(row.Value(Fields.Grid_Columns.IsNotRequired)))

        If Not procResults.Success Then
          isValid = False
          If procResults.IsNotValidation Then MainForm.LogScreenProcResultError(procResults)
          MessageBoxHelper.ShowOK(procResults.UserErrorMessage(Nothing, Nothing), False)
        End If
        _cfg.Refresh()
        Return isValid
      End With
    End Function

    ''' <summary>
    ''' Runs without confirmation, passing the row's current IsReadyToSend value (Nothing becomes
    ''' False through CBool), so one method handles both mark and undo.
    ''' </summary>
    Friend Function MarkAsReadyToSend(ByVal row As GridRow) As Boolean
      With _cfg.Fields
        Dim procResults As ProcResult = Nothing
        Dim isValid As Boolean = True

        procResults = Helpers.RENNONOR.DataLayer.EngagementLetter_ReadyToSend.Execute(row.Value(Fields.Grid_Columns.EngagementLetterID), CBool(row.Value(Fields.Grid_Columns.IsReadyToSend)))

        If Not procResults.Success Then
          isValid = False
          If procResults.IsNotValidation Then MainForm.LogScreenProcResultError(procResults)
          MessageBoxHelper.ShowOK(procResults.UserErrorMessage(Nothing, Nothing), False)
        End If
        _cfg.Refresh()
        Return isValid
      End With
    End Function

    ''' <summary>
    ''' Confirms, then records the terms as sent with a fixed True flag; the rest matches the other
    ''' row actions.
    ''' </summary>
    Friend Function ResendEngagementLetterTerms(ByVal row As GridRow) As Boolean
      With _cfg.Fields
        Dim questionText As String = "Are you sure you want to resend Terms of Business and Engagement Information to the client?"
        If Not String.IsNullOrEmpty(questionText) AndAlso MessageBoxHelper.ShowYesNo(questionText, False) = Windows.Forms.DialogResult.No Then
          Return False
        End If
        Dim procResults As ProcResult = Nothing
        Dim isValid As Boolean = True

        procResults = Helpers.RENNONOR.DataLayer.EngagementLetter_TermsSent.Execute(row.Value(Fields.Grid_Columns.EngagementLetterID), True)

        If Not procResults.Success Then
          isValid = False
          If procResults.IsNotValidation Then MainForm.LogScreenProcResultError(procResults)
          MessageBoxHelper.ShowOK(procResults.UserErrorMessage(Nothing, Nothing), False)
        End If
        _cfg.Refresh()
        Return isValid
      End With
    End Function

    ''' <summary>
    ''' Sends the email through the custom method first and records the letter as sent only after
    ''' that reports success.
    ''' </summary>
    Friend Function SendEngagementLetterEmail(ByVal row As GridRow) As Boolean
      With _cfg.Fields
        Dim questionText As String = "Are you sure you want to send this Engagement Letter?"
        If Not String.IsNullOrEmpty(questionText) AndAlso MessageBoxHelper.ShowYesNo(questionText, False) = Windows.Forms.DialogResult.No Then
          Return False
        End If
        Dim procResults As ProcResult = Nothing
        Dim customMethodResults As ICustomMethodResult = Nothing
        Dim isValid As Boolean = True

        customMethodResults = _cfg.CustomMethods.SendEmail_EngagementLetter(Nothing, row)

        ' On send failure it shows the custom method's message only when one is present,
        ' refreshes, and returns False without calling EngagementLetter_Sent.
        If Not customMethodResults.Success Then
          isValid = False

          If customMethodResults.HasMessage Then
            MessageBoxHelper.ShowOK(customMethodResults.UserMessage, False)
          End If

          _cfg.Refresh()
          Return False
        End If

        ' Reached only after SendEmail_EngagementLetter reported success, so a failure reported
        ' below comes after that send step has already succeeded.
        procResults = Helpers.RENNONOR.DataLayer.EngagementLetter_Sent.Execute(row.Value(Fields.Grid_Columns.EngagementLetterID))

        If Not procResults.Success Then
          isValid = False
          If procResults.IsNotValidation Then MainForm.LogScreenProcResultError(procResults)
          MessageBoxHelper.ShowOK(procResults.UserErrorMessage(Nothing, Nothing), False)
        End If
        _cfg.Refresh()
        Return isValid
      End With
    End Function

  End Class
End Namespace
