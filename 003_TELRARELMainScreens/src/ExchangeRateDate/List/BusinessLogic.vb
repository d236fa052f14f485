' Drives a list screen of exchange rates by date: a filter panel, an editable grid with Save and
' Cancel, keyboard shortcuts, and two buttons that open a CSV import dialog and an import details
' screen. Every handler works through the Configuration passed to the constructor, reaching its
' Fields, DataBinder, CustomMethods and screen operations such as Refresh and SetAbortAndClose.
' Changing a filter clears Grid_DATA.CacheItem and hides the content until the Filter button
' refreshes the screen. Grid edits pass through Grid_GridChanged into
' Grid_RefreshControlPermissions, which rechecks row validity and locks the rest of the
' application while the grid has unsaved changes. RefreshState turns HasExchangeRateDateImport
' into a State that enables or disables the two import buttons.
Imports RalnoRo.WinForms.Config.Controls.Base.Interfaces
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main.Screens.CSVImport_ExchangeRateDate

Namespace ExchangeRateDate.List
    Public Class BusinessLogic

        ''' <summary>
        ''' Set once in the constructor. Every handler reads fields, the data binder and
        ''' screen-level flags through this object.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Holds the State computed by the most recent RefreshState call. It is Nothing until
        ''' RefreshState has run once.
        ''' </summary>
        Private _currentState As State
        Friend ReadOnly Property CurrentState As State
            Get
                Return Me._currentState
            End Get
        End Property


        ''' <summary>
        ''' Only stores the configuration. The grid is initialised later in RefreshGrids_GridTab,
        ''' and the state is filled in by RefreshState.
        ''' </summary>
        Sub New(config As Configuration)
            _cfg = config

        End Sub


        ''' <summary>
        ''' Opens the CSV import editor as a dialog with new spawn parameters. For any result other
        ''' than Cancel, the dialog's fields go to the custom PostNav hook and its message, if any,
        ''' is shown. An exception from the hook is logged and the method returns. On Cancel, focus
        ''' goes back to the first filter.
        ''' </summary>
        Public Sub EDITCSVIMPORT_EXCHANGERATEDATEBUTTON_Click(sender As Object, e As EventArgs)
            Dim f = Me._cfg.Fields

            Dim res = App.MainForm.OpenDialog(GetType(Screens.CSVImport_ExchangeRateDate.Editor.Configuration), New Screens.CSVImport_ExchangeRateDate.Editor.SpawnParameters)

            If res.Result <> DialogResult.Cancel Then
                Try
                    ' The hook's result is stored on the configuration and then checked for a user
                    ' message.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.EDITCSVIMPORT_EXCHANGERATEDATEBUTTON_PostNav(sender, e, res.Fields)
                    If _cfg.CustomMethodResult.HasMessage Then
                        MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                    End If
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex)
                    Return
                End Try
            End If
            ' Checked separately from the branch above. A logged hook exception has already
            ' returned, so this branch only runs for a cancelled dialog.
            If res.Result = DialogResult.Cancel Then
                _cfg.SelectFirstFilter()
            End If
        End Sub


        Public Sub VIEWEXCHANGERATEDATEIMPORTBUTTON_Click(sender As Object, e As EventArgs)
            Dim f = Me._cfg.Fields

            ' Opens the import details screen with new spawn parameters. No result is read back,
            ' unlike the CSV import dialog.
            App.MainForm.OpenScreen(GetType(Screens.ExchangeRateDateImport.Details.Configuration), New Screens.ExchangeRateDateImport.Details.SpawnParameters, False)
        End Sub


        ''' <summary>
        ''' Maps keys to grid and filter actions. F12 and F11 only move focus to Save or Cancel, and
        ''' only on the Grid tab. Alt+S and Alt+C also run the matching handler, but only when the
        ''' button has Full permission and the Grid tab is selected. Alt+F and Alt+L run Filter and
        ''' Clear when permitted, on any tab.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)
            Try
                With Me._cfg
                    If e.KeyCode = Keys.F12 Then
                        'Copy this block - F12 for Save
                        If .Fields.Tabs.SelectedTab = "Grid" Then
                            _cfg.Fields.GridSaveButton.Select()
                        End If
                    ElseIf e.Alt And e.KeyCode = Keys.S Then
                        If .Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                            If .Fields.Tabs.SelectedTab = "Grid" Then
                                .Fields.GridSaveButton.Select()
                                ' Called through _cfg.BusinessLogic with Nothing arguments.
                                ' GridSaveButton_Click checks the Save button's permission again
                                ' itself.
                                .BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
                            End If
                        End If
                    ElseIf e.KeyCode = Keys.F11 Then
                        'Copy this block - F11 for Cancel
                        If .Fields.Tabs.SelectedTab = "Grid" Then
                            _cfg.Fields.GridCancelButton.Select()
                        End If
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        If .Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                            If .Fields.Tabs.SelectedTab = "Grid" Then
                                .Fields.GridCancelButton.Select()
                                ' CancelButton_Click discards edits by refreshing the whole
                                ' screen.
                                .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                            End If
                        End If
                    ElseIf e.KeyCode = Keys.F4 Then
                        'Copy this block - F4 for Collapse and Expand
                        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If
                    ElseIf e.Alt And e.KeyCode = Keys.F Then
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                            .Fields.FilterPanelFilterButton.Select()
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.Alt And e.KeyCode = Keys.L Then
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If

                    End If
                End With
            Catch ex As ScreenDataException
                ' A ScreenDataException passes its parameter text and user message to the abort.
                ' Any other exception uses the plain overload.
                Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                Me._cfg.SetAbortAndClose(ex)
            Finally
                ' Runs on success too. It only reports a critical error when a step above has
                ' flagged the screen for abort.
                If Me._cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me._cfg)
                End If
            End Try

        End Sub


        ''' <summary>
        ''' Initialises the grid on first use. It reloads grid data through the DataBinder only when
        ''' the screen is not yet initialised, the grid is dirty, or Grid_DATA is not valid.
        ''' Otherwise the loaded rows are kept as they are.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(Optional sender As Object = Nothing, Optional e As EventArgs = Nothing)
            Dim f = Me._cfg.Fields

            If Not f.Grid.IsInitialised Then f.Grid.Initialise()

            If Not Me._cfg.IsInitialised OrElse f.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
                Me._cfg.DataBinder.Refresh_Grid()

                ' Full dependency permission is granted only after a reload.
                f.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Full
            End If

        End Sub
        ''' <summary>
        ''' Writes the row's current validity into COLUMN_ISVALID, which Grid_IsValid later scans. A
        ''' Nothing row skips that step but still refreshes permissions. Passing Typing leaves the
        ''' grid's own modal permission untouched.
        ''' </summary>
        Public Sub Grid_GridChanged(sender As Object, row As GridRow)
            If row IsNot Nothing Then
                row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Me.Grid_RowIsValid(row)
            End If

            Me.Grid_RefreshControlPermissions(UserInteractionType.Typing, Me._cfg.Fields.Grid.Name)
        End Sub

        Public Sub Grid_CellValueChanged(sender As Object, column As GridColumn, row As GridRow)
            Dim f = Me._cfg.Fields

            ' Validity and permissions are updated before the custom hook runs, so the hook sees
            ' the new COLUMN_ISVALID value.
            Me.Grid_GridChanged(sender, row)
            Try
                Me._cfg.CustomMethodResult = _cfg.CustomMethods.Grid_CellValueChanged(sender, column, row)
                If Me._cfg.CustomMethodResult.IsScreenDataException Then
                    ' This exception is thrown inside the Try, so the generic Catch below logs it
                    ' like any other hook failure rather than aborting the screen.
                    Throw New ScreenDataException(Me._cfg.CustomMethodResult)
                Else
                    If Me._cfg.CustomMethodResult.HasMessage Then
                        MessageBoxHelper.ShowOK(Me._cfg.CustomMethodResult.UserMessage, False)
                    End If
                End If
            Catch ex As Exception
                MainForm.LogCustomMethodException(ex)
                Return
            End Try
        End Sub

        Public Sub Grid_CellEditorInitialised(sender As Object, column As GridColumn, row As GridRow)

        End Sub

        ''' <summary>
        ''' Only GRID_DELETEBUTTON is handled. It acts on the grid's current row, not on the row
        ''' argument.
        ''' </summary>
        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

            With Me._cfg.Fields
                Select Case buttonName
                    Case "GRID_DELETEBUTTON"
                        ' A row that was not added in this session yet has no ExchangeRateDateID
                        ' is refused with a message.
                        If Not .Grid.CurrentRow(False).IsAdded AndAlso .Grid.CurrentRow(False).Value(Fields.Grid_Columns.ExchangeRateDateID) Is Nothing Then
                            MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
                            Return
                        End If

                        ' A row with no database ID (Nothing or DBNull) is removed outright. A row
                        ' with an ID has COLUMN_ISDELETED toggled, so a second click restores it.
                        ' Grid_RowIsValid counts a flagged row as valid.
                        If .Grid.CurrentRow(False).Value(Fields.Grid_Columns.ExchangeRateDateID) Is Nothing OrElse .Grid.CurrentRow(False).Value(Fields.Grid_Columns.ExchangeRateDateID) Is DBNull.Value Then
                            .Grid.DeleteCurrentRow()
                        Else
                            .Grid.CurrentRow(False).Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not .Grid.CurrentRow(False).Value(Fields.Grid_Columns.COLUMN_ISDELETED)
                        End If

                        .Grid.RepaintCurrentRow()
                        ' Marking the grid dirty makes Grid_RefreshControlPermissions enable
                        ' Cancel and lock menus, filters and other windows.
                        .Grid.IsDirty = True

                        ' After DeleteCurrentRow the current row may be another row or Nothing.
                        ' Grid_GridChanged skips validation for Nothing.
                        Me.Grid_GridChanged(.Grid, .Grid.CurrentRow(False))

                End Select
            End With
        End Sub


        Friend Sub Grid_RowClick(sender As Object, column As GridColumn, row As GridRow)
            Dim f = Me._cfg.Fields

            ' Reacts only to a click in the error button column of a row whose COLUMN_ERRORFLAG is
            ' set. All other clicks do nothing.
            If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG) Then
                If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
                    MessageBoxHelper.ShowOK(CStr(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT)), False)
                Else
                    ' Shown when the error text is empty, so the user still gets a response to
                    ' clicking the icon.
                    MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                End If
                Return
            End If
        End Sub


        ''' <summary>
        ''' Collects validation messages and shows them one per line. Any message stops the filter
        ''' from running. Example: Date From in June and Date To in January of the same year gives
        ''' one message, and no refresh.
        ''' </summary>
        Public Sub FilterButton_Click(sender As Object, e As EventArgs)
            Dim f = Me._cfg.Fields
            Dim errorMessages As New List(Of String)

            If f.DateFromFilterDatePicker.Value > f.DateToFilterDatePicker.Value Then errorMessages.Add("'Date From' cannot be after 'Date To'")


            If errorMessages.Count > 0 Then
                MessageBoxHelper.ShowOK(String.Join(vbNewLine, errorMessages), False)
                Return
            End If

            ' Dropping the cached grid data before Refresh makes the new filter values take
            ' effect. The flag is set before Refresh so the refresh sees the Filter button as
            ' pressed.
            Grid_DATA.CacheItem = Nothing

            Me._cfg.IsFilterButtonClicked = True
            Me._cfg.Refresh()
        End Sub


        ''' <summary>
        ''' Resets every filter to its default and refreshes. The spawn parameters are replaced,
        ''' both combo boxes are cleared and the date range is set to the year before the system
        ''' date. Example: a SysDate in year N gives StartOfYear to EndOfYear of year N-1.
        ''' </summary>
        Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
            Dim f = Me._cfg.Fields
            Grid_DATA.CacheItem = Nothing

            Me._cfg.SpawnParameters = New SpawnParameters
            f.CurrencyIDFilterComboBox.SelectedValue = Nothing
            f.ExchangeRateSourceIDFilterComboBox.SelectedValue = Nothing
            ' The default range is taken from the year before RENNONOR.SysDate, not from the machine
            ' clock.
            f.DateFromFilterDatePicker.Value = StartOfYear(RENNONOR.SysDate.Value.AddYears(-1))
            f.DateToFilterDatePicker.Value = EndOfYear(RENNONOR.SysDate.Value.AddYears(-1))

            ' Unlike FilterButton_Click, this leaves the clicked flag False before the refresh.
            Me._cfg.IsFilterButtonClicked = False
            Me._cfg.Refresh()
        End Sub
        ''' <summary>
        ''' Collapses the filter panel, then moves focus to the first control of the content panel.
        ''' This needs that panel to hold at least one control.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
            App.MainForm.CollapseFilterPanel(Me._cfg.IsContentShowing)
            Me._cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL).Controls(0))
        End Sub
        ''' <summary>
        ''' Expands the filter panel and puts focus on the first filter so the user can type
        ''' straight away.
        ''' </summary>
        Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
            App.MainForm.ExpandFilterPanel(Me._cfg.IsContentShowing)
            Me._cfg.SelectFirstFilter()
        End Sub


        ''' <summary>
        ''' The four filter change handlers share this logic. The Filter button is enabled only
        ''' while DataBinder.Filters_IsValid holds, and the cached grid data is dropped. Once the
        ''' screen is initialised, the clicked flag is cleared and the content panel hidden, so old
        ''' results are not shown against new filters. Before initialisation, setting the filters
        ''' leaves the content as it is.
        ''' </summary>
        Public Sub CurrencyIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With Me._cfg.Fields
                    If Me._cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.None
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If Me._cfg.IsInitialised Then
                        Me._cfg.IsFilterButtonClicked = False
                        Me._cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch ex As ScreenDataException
                Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                Me._cfg.SetAbortAndClose(ex)
            Finally
                If Me._cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me._cfg)
                End If
            End Try
        End Sub


        ''' <summary>
        ''' Same steps as the currency filter handler, triggered by the exchange rate source combo
        ''' box.
        ''' </summary>
        Public Sub ExchangeRateSourceIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With Me._cfg.Fields
                    If Me._cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.None
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If Me._cfg.IsInitialised Then
                        Me._cfg.IsFilterButtonClicked = False
                        Me._cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch ex As ScreenDataException
                Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                Me._cfg.SetAbortAndClose(ex)
            Finally
                If Me._cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me._cfg)
                End If
            End Try
        End Sub


        ''' <summary>
        ''' Same steps as the currency filter handler, for the Date From picker. The range order
        ''' itself is only checked when Filter is clicked.
        ''' </summary>
        Public Sub DateFromFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
            Try
                With Me._cfg.Fields
                    If Me._cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.None
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If Me._cfg.IsInitialised Then
                        Me._cfg.IsFilterButtonClicked = False
                        Me._cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch ex As ScreenDataException
                Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                Me._cfg.SetAbortAndClose(ex)
            Finally
                If Me._cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me._cfg)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Same steps as the currency filter handler, for the Date To picker.
        ''' </summary>
        Public Sub DateToFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
            Try
                With Me._cfg.Fields
                    If Me._cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.None
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If Me._cfg.IsInitialised Then
                        Me._cfg.IsFilterButtonClicked = False
                        Me._cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch ex As ScreenDataException
                Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                Me._cfg.SetAbortAndClose(ex)
            Finally
                If Me._cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me._cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' When focus leaves, a Date From outside the picker's MinValue..MaxValue range is reported
        ''' with the bound in dd/MM/yyyy and cleared. The second check reads Value again, so a value
        ''' already cleared is skipped. An empty picker is left alone.
        ''' </summary>
        Public Sub DateFromFilterDatePicker_Leave(sender As Object, e As EventArgs)
            Dim f = Me._cfg.Fields

            If f.DateFromFilterDatePicker.Value IsNot Nothing Then
                If f.DateFromFilterDatePicker.Value < f.DateFromFilterDatePicker.MinValue Then
                    MessageBoxHelper.ShowOK($"'Date From' cannot be before {f.DateFromFilterDatePicker.MinValue:dd/MM/yyyy}", False)
                    f.DateFromFilterDatePicker.Value = Nothing
                End If
            End If
            If f.DateFromFilterDatePicker.Value IsNot Nothing Then
                If f.DateFromFilterDatePicker.Value > f.DateFromFilterDatePicker.MaxValue Then
                    MessageBoxHelper.ShowOK($"'Date From' cannot be after {f.DateFromFilterDatePicker.MaxValue:dd/MM/yyyy}", False)
                    f.DateFromFilterDatePicker.Value = Nothing
                End If
            End If
        End Sub
        ''' <summary>
        ''' Same bounds check and clearing as Date From, applied to the Date To picker.
        ''' </summary>
        Public Sub DateToFilterDatePicker_Leave(sender As Object, e As EventArgs)
            Dim f = Me._cfg.Fields

            If f.DateToFilterDatePicker.Value IsNot Nothing Then
                If f.DateToFilterDatePicker.Value < f.DateToFilterDatePicker.MinValue Then
                    MessageBoxHelper.ShowOK($"'Date To' cannot be before {f.DateToFilterDatePicker.MinValue:dd/MM/yyyy}", False)
                    f.DateToFilterDatePicker.Value = Nothing
                End If
            End If
            If f.DateToFilterDatePicker.Value IsNot Nothing Then
                If f.DateToFilterDatePicker.Value > f.DateToFilterDatePicker.MaxValue Then
                    MessageBoxHelper.ShowOK($"'Date To' cannot be after {f.DateToFilterDatePicker.MaxValue:dd/MM/yyyy}", False)
                    f.DateToFilterDatePicker.Value = Nothing
                End If
            End If
        End Sub


        ''' <summary>
        ''' The dirty state last applied to application-wide permissions. It starts False, so menus,
        ''' filters and other windows are only changed when the dirty state flips.
        ''' </summary>
        Private _isDirty_PermissionType As Boolean
        ''' <summary>
        ''' Recomputes permissions from the grid's dirty and valid state. Application-wide and
        ''' filter permissions change only when dirtiness differs from _isDirty_PermissionType.
        ''' Save, Cancel and the grid's applied permission are recomputed on every call.
        ''' </summary>
        Public Sub Grid_RefreshControlPermissions(Optional userInteractionType As UserInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.None, Optional gridName As String = Nothing)
            Dim modalPermission As PermissionType
            Dim nonModalPermission As PermissionType

            With Me._cfg.Fields
                ' Unsaved changes in either the DataBinder or the grid count as dirty.
                Dim isDirty As Boolean = Me._cfg.DataBinder.IsDirty
                If Me._cfg.Fields.Grid.IsDirty Then isDirty = True
                Dim isValid As Boolean = True

                If Not Me.Grid_IsValid() Then isValid = False


                If isDirty <> Me._isDirty_PermissionType Then
                    Me._isDirty_PermissionType = isDirty

                    App.MainForm.IsModal = isDirty


                    ' While dirty, menus, other windows and filter inputs become read-only, and
                    ' the Filter, Clear and both import buttons are disabled. When clean, all of
                    ' them get Full permission.
                    If isDirty Then
                        modalPermission = PermissionType.Read
                        nonModalPermission = PermissionType.None
                    Else
                        modalPermission = PermissionType.Full
                        nonModalPermission = PermissionType.Full
                    End If

                    App.MainForm.SetNonActiveWindows(modalPermission)


                    App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermission
                    App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermission

                    .CurrencyIDFilterComboBox.ControlPermissions.ModalPermissionType = modalPermission
                    .ExchangeRateSourceIDFilterComboBox.ControlPermissions.ModalPermissionType = modalPermission
                    .DateFromFilterDatePicker.ControlPermissions.ModalPermissionType = modalPermission
                    .DateToFilterDatePicker.ControlPermissions.ModalPermissionType = modalPermission


                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = nonModalPermission
                    .FilterPanelClearButton.ControlPermissions.ModalPermissionType = nonModalPermission
                    .EditCSVImport_ExchangeRateDateButton.ControlPermissions.ModalPermissionType = nonModalPermission 'FBNM-73
                    .ViewExchangeRateDateImportButton.ControlPermissions.ModalPermissionType = nonModalPermission 'FBNM-73


                    ' Typing, and the default None, leave the grid's modal permission as it is, so
                    ' editing is not interrupted. Clicking and Leaving set it to the modal
                    ' permission, which is Read while dirty.
                    If userInteractionType = UserInteractionType.Typing Then
                    ElseIf userInteractionType = UserInteractionType.Clicking Then
                        .Grid.ControlPermissions.ModalPermissionType = modalPermission

                    ElseIf userInteractionType = UserInteractionType.Leaving Then
                        .Grid.ControlPermissions.ModalPermissionType = modalPermission

                    End If

                End If

                ' Save needs the grid to be both dirty and valid, while Cancel only needs it
                ' dirty. Example: an edited row with a negative rate disables Save but leaves
                ' Cancel enabled.
                If isDirty AndAlso isValid Then
                    .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.None
                End If
                If isDirty Then
                    .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.None
                End If

                ' Applied on every call, so Save and Cancel changes show even when dirtiness did
                ' not flip.
                .Grid.ApplyPermissionType()

            End With ''Me._cfg.Fields

        End Sub

        ''' <summary>
        ''' Counts the grid as valid when it has no permission or no data. Otherwise any row whose
        ''' COLUMN_ISVALID is False makes it invalid. When all stored flags pass and the grid is
        ''' dirty, the current row is rechecked directly with Grid_RowIsValid.
        ''' </summary>
        Public Function Grid_IsValid() As Boolean
            With Me._cfg.Fields
                If .Grid.ControlPermissions.CurrentPermissionType = PermissionType.None OrElse .Grid.Data Is Nothing Then
                    Return True
                Else
                    Dim anyInvalid As Boolean = .Grid.Data.AsEnumerable.Any(Function(row) Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName))

                    Dim currentRow = .Grid.CurrentRow(True)
                    If Not anyInvalid AndAlso .Grid.IsDirty AndAlso currentRow IsNot Nothing Then
                        Return Me.Grid_RowIsValid(currentRow)
                    Else
                        Return Not anyInvalid
                    End If
                End If
            End With

        End Function


        ''' <summary>
        ''' Rules for one row. Nothing is invalid. A row flagged deleted is always valid. Otherwise
        ''' currency, date, rate and source are all required and the rate must not be negative.
        ''' Example: a rate of 0 passes and -1 fails.
        ''' </summary>
        Public Function Grid_RowIsValid(row As GridRow) As Boolean
            With Me._cfg.Fields
                If row Is Nothing Then Return False
                ' Checked first, so a row marked for deletion never blocks saving, even with empty
                ' required cells.
                If CBool(row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED)) Then Return True

                If row.ValidationValue(Fields.Grid_Columns.CurrencyID) Is Nothing Then Return False
                If row.ValidationValue(Fields.Grid_Columns.ExchangeRateDate) Is Nothing Then Return False
                If row.ValidationValue(Fields.Grid_Columns.ExchangeRate) Is Nothing Then Return False
                If row.ValidationValue(Fields.Grid_Columns.ExchangeRateSourceID) Is Nothing Then Return False
                If row.ValidationValue(Fields.Grid_Columns.ExchangeRate) < 0 Then Return False

                Return True
            End With

        End Function


        ''' <summary>
        ''' Builds a State from two ExactMatch tests of HasExchangeRateDateImport, one against True
        ''' and one against False.
        ''' </summary>
        Protected Function GetState() As State
            With Me._cfg.Fields
                Return New State(ExactMatch(.HasExchangeRateDateImport, True), ExactMatch(.HasExchangeRateDateImport, False))
            End With
        End Function


        ''' <summary>
        ''' Stores a fresh State, resets the state permissions of the tab and both buttons, and then
        ''' narrows them. An existing import disables the CSV import editor button, and no import
        ''' disables the view button. Resetting first means a button disabled by an earlier state is
        ''' enabled again.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With Me._cfg.Fields
                    Me._currentState = Me.GetState

                    .GridTab.ControlPermissions.ResetState()
                    .EditCSVImport_ExchangeRateDateButton.ControlPermissions.ResetState()
                    .ViewExchangeRateDateImportButton.ControlPermissions.ResetState()

                    ' The two flags are tested independently, so each button's state permission
                    ' depends only on its own flag.
                    If Me._currentState.HasExchangeRateDateImport Then
                        .EditCSVImport_ExchangeRateDateButton.ControlPermissions.StatePermissionType = PermissionType.None
                    End If
                    If Me._currentState.HasNoExchangeRateDateImport Then
                        .ViewExchangeRateDateImportButton.ControlPermissions.StatePermissionType = PermissionType.None 'FBNM-89
                    End If


                    .EditCSVImport_ExchangeRateDateButton.ControlPermissions.ApplyPermissionType()
                    .ViewExchangeRateDateImportButton.ControlPermissions.ApplyPermissionType()


                    ' The tab's permissions are reset and applied without any state-specific
                    ' change in between.
                    .GridTab.ControlPermissions.ApplyPermissionType()
                End With
            Catch ex As ScreenDataException
                Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                Me._cfg.SetAbortAndClose(ex)
            Finally
                If Me._cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me._cfg)
                End If
            End Try
        End Sub


        ''' <summary>
        ''' Runs only when the Save button has Full permission. isValid and anySaved both start
        ''' True, so DataBinder.Grid_Save always runs and its result picks the path. Success
        ''' refreshes the whole screen. Failure reloads only the grid and shows the stored error
        ''' message.
        ''' </summary>
        Public Sub GridSaveButton_Click(sender As Object, e As EventArgs)
            Dim isValid As Boolean = True
            Dim anySaved As Boolean = True


            With Me._cfg.Fields
                If .GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                    If isValid Then
                        If anySaved Then anySaved = Me._cfg.DataBinder.Grid_Save()

                        Dim isPartialSuccess As Boolean = .Grid.IsPartialSuccess
                        If .Grid.HasError Then
                            ' Example: an ErrorCount of 3 gives "3 record(s) could not be
                            ' saved...", and that text is shown after the grid reloads.
                            .Grid.SaveErrorMessage = $"{ .Grid.ErrorCount} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes."
                        Else
                            .Grid.SaveErrorMessage = Nothing
                        End If
                    End If

                    If isValid And anySaved Then
                        Me._cfg.Refresh()
                    ElseIf isValid Then
                        Me._cfg.DataBinder.Refresh_Grid()
                        If .Grid.HasError Then MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage, False)
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' Discards grid edits by refreshing the whole screen, without asking for confirmation.
        ''' </summary>
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            With Me._cfg.Fields
                Me._cfg.Refresh()
            End With
        End Sub

        ''' <summary>
        ''' When focus leaves an invalid grid whose current row is the new-row entry, that row is
        ''' deleted. Valid grids and existing rows are left unchanged.
        ''' </summary>
        Friend Sub Grid_Leave(sender As Object, e As EventArgs)
            With Me._cfg.Fields
                If Not Me.Grid_IsValid() AndAlso .Grid.CurrentRow(False) IsNot Nothing AndAlso .Grid.CurrentRow(False).IsNewRow Then
                    .Grid.DeleteCurrentRow()
                End If
            End With
        End Sub
    End Class

End Namespace
