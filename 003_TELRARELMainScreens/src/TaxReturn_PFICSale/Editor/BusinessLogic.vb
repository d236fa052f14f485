' Drives the PFIC sale list screen: it opens the sale editor dialog to add or edit a sale, handles
' keys and the PFIC filter, and turns field flags into permissions on the grid and buttons. A
' filter change drops the cached grid data and calls RefreshGrids_MainTab, which reloads the grid
' only while the filter data is valid and then applies RefreshState_Grid. RefreshState sets
' permissions on the add button. Both refresh paths read the Configuration's
' IsScreenTabFilterRefreshInProgress flag and TabFilterEventTally, which hold them off while
' filters are changing. The key, state and filter handlers pass exceptions to SetAbortAndClose and
' then report a critical screen error.
Imports RalnoRo.WinForms.Base.App
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.Helpers.GeneralHelpers

Namespace TaxReturn_PFICSale.Editor
    Public Class BusinessLogic

        ''' <summary>
        ''' Shared screen configuration that gives access to fields, the data binder, the dialog
        ''' form and the abort state.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Snapshot from the last RefreshState run; until that runs it is the default State, with
        ''' all three flags False.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

#Region " EVENT METHODS "

#Region "   MAIN "
        ''' <summary>
        ''' Opens the sale editor for a new sale, preset with the PFIC chosen in the filter combo.
        ''' The list is refreshed unless the dialog was cancelled, but a cancel that still carries
        ''' row-version validation also refreshes.
        ''' </summary>
        Public Sub MAIN_ADDTAXPFICSALEBUTTON_Click(sender As Object, e As EventArgs)
            Dim fields As Fields = _cfg.Fields

            Dim result = MainForm.OpenDialog(GetType(TELRAREL.Main.Screens.TaxPFICSale.Editor.Configuration), New TELRAREL.Main.Screens.TaxPFICSale.Editor.SpawnParameters With {.TaxPFICID = _cfg.Fields.Main_TaxPFICIDFilterComboBox.SelectedValue})
            If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                _cfg.Refresh()
            End If
        End Sub

        Public Sub KeyDown(e As KeyEventArgs)
            Try
                With _cfg
                    ' F11 only highlights the cancel button and stops, so the Alt+C check below is
                    ' not reached.
                    If e.KeyCode = Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()
                        Exit Sub
                    End If

                    If e.Alt _
                        And e.KeyCode = Keys.C Then
                        ' Alt+C acts as Cancel only when the cancel button is editable; otherwise
                        ' the key does nothing.
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If

                End With

            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Runs after either catch, so any exception recorded through SetAbortAndClose is
                ' shown as a critical screen error.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)
            ' Both guards stop the reload while Refresh is rebuilding the tab filters or a
            ' filter-change handler is partway through, so the grid is not reloaded from half-set
            ' filters.
            If _cfg.IsScreenTabFilterRefreshInProgress Then Exit Sub
            If _cfg.TabFilterEventTally.HasEvents Then Exit Sub

            If _cfg.DataBinder.MainTabFilters_IsValid Then
                'Main Grids
                If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
                ' Permissions are recomputed on every pass, but rows are reloaded only when the
                ' screen is not yet initialised, the grid is dirty, or the cached grid data is no
                ' longer valid.
                _cfg.BusinessLogic.RefreshState_Grid()
                If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
                    _cfg.DataBinder.Refresh_Grid()
                    _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Editable
                End If
            Else
                'parent data is invalid
                _cfg.Fields.Grid.Clear()
                ' With invalid parent filters the grid is emptied and denied, so no rows from an
                ' earlier filter stay visible or usable.
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.AccessDenied
            End If
        End Sub

        Public Sub RefreshState_Grid()
            Try
                With _cfg.Fields
                    Dim state = GetState()

                    ' Both permission sets are reset first, so a denial from an earlier state does
                    ' not remain once its flag turns False.
                    .Grid.ControlPermissions.ResetState()

                    Fields.Grid_Columns.EditTaxPFICSaleButton.ControlPermissions.ResetState()
                    ' Each true flag sets AccessDenied on its own. For example, a final return
                    ' with a valid nationality still denies the edit button through the third
                    ' check.
                    If state.HasNoTaxPFICSale Then .Grid.ControlPermissions.StatePermissionType = PermissionType.AccessDenied
                    If state.IsNotValidNationality Then Fields.Grid_Columns.EditTaxPFICSaleButton.ControlPermissions.StatePermissionType = PermissionType.AccessDenied
                    If state.TaxReturnStatusID_IsFinal Then Fields.Grid_Columns.EditTaxPFICSaleButton.ControlPermissions.StatePermissionType = PermissionType.AccessDenied

                    ' The edit button's combined permission takes effect here, after all three
                    ' checks have run.
                    Fields.Grid_Columns.EditTaxPFICSaleButton.ControlPermissions.ApplyPermissionType()
                End With
            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Overloads Sub Grid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)
            Dim fields As Fields = _cfg.Fields
            Select Case buttonName
                Case Fields.Grid_Columns.EditTaxPFICSaleButton.Name
                    ' Rows without a sale ID do nothing. Otherwise the editor opens on that sale,
                    ' and the same cancel and row-version rule used for adding decides the
                    ' refresh.
                    If row.Value(Fields.Grid_Columns.TaxPFICSaleID) IsNot Nothing Then
                        Dim result = MainForm.OpenDialog(GetType(TELRAREL.Main.Screens.TaxPFICSale.Editor.Configuration), New TELRAREL.Main.Screens.TaxPFICSale.Editor.SpawnParameters With {.TaxPFICSaleID = row.Value(Fields.Grid_Columns.TaxPFICSaleID)})
                        If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                            _cfg.Refresh()
                        End If
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' A double-click opens the editor if the edit button is editable, or if it is viewable but
        ''' neither a data action nor modal; otherwise the double-click is ignored. It reuses
        ''' Grid_ButtonClick, so both paths share the ID check and the refresh.
        ''' </summary>
        Friend Sub Grid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
            Dim fields As Fields = _cfg.Fields

            'Select the record and check to launch editor.  Editor will for permissions and prevent data loss
            If Fields.Grid_Columns.EditTaxPFICSaleButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable _
            OrElse (Fields.Grid_Columns.EditTaxPFICSaleButton.ControlPermissions.CurrentPermissionType = PermissionType.Viewable _
             AndAlso Not Fields.Grid_Columns.EditTaxPFICSaleButton.IsDataAction _
             AndAlso Not Fields.Grid_Columns.EditTaxPFICSaleButton.ControlPermissions.IsModal) _
            Then
                Grid_ButtonClick(sender, Fields.Grid_Columns.EditTaxPFICSaleButton.Name, row)
            End If
        End Sub

#End Region

#End Region

#Region "   EVENT SUPPORT METHODS "

#Region "   MAIN   "
        Public Sub Main_TaxPFICIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                Dim fields As Fields = _cfg.Fields
                ' The tally is raised around the cache reset so RefreshGrids_MainTab holds off for
                ' that span. The explicit call below then refreshes once, after the tally is
                ' lowered.
                _cfg.TabFilterEventTally.Increment()
                ' Dropping the cached grid data keeps the grid from being judged valid against
                ' rows cached for the previous PFIC.
                Grid_DATA.CacheItem = Nothing
                _cfg.TabFilterEventTally.Decrement()
                _cfg.BusinessLogic.RefreshGrids_MainTab(sender, e)
            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
#End Region

#End Region

#Region "   STATE   "

#Region "   SCREEN ELEMENTS   "

        ''' <summary>
        ''' Builds the State flags with ExactMatch. HasNoTaxPFICSale is set when HasTaxPFICSale
        ''' matches False, and the other two are set when their field matches True.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Dim state As New State(HasNoTaxPFICSale:=ExactMatch(.HasTaxPFICSale, False),
                                       IsNotValidNationality:=ExactMatch(.IsNotValidNationality, True),
                                       TaxReturnStatusID_IsFinal:=ExactMatch(.TaxReturnStatusID_IsFinal, True))
                Return state
            End With
        End Function

#End Region

        Public Sub RefreshState()
            Try
                ' Skipped while tab filters reload; Refresh calls RefreshState again itself after
                ' clearing that flag.
                If _cfg.IsScreenTabFilterRefreshInProgress Then Return
                With _cfg.Fields
                    ' Stored so other code can read the latest flags through CurrentState.
                    _CurrentState = GetState()

                    'MAIN   TAB
                    .Main_AddTaxPFICSaleButton.ControlPermissions.ResetState()
                    ' The add button is denied for an invalid nationality or a final return;
                    ' either flag alone is enough.
                    If _CurrentState.IsNotValidNationality Then .Main_AddTaxPFICSaleButton.ControlPermissions.StatePermissionType = PermissionType.AccessDenied
                    If _CurrentState.TaxReturnStatusID_IsFinal Then .Main_AddTaxPFICSaleButton.ControlPermissions.StatePermissionType = PermissionType.AccessDenied
                    .Main_AddTaxPFICSaleButton.ControlPermissions.ApplyPermissionType()

                End With
            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

#Region "   TAB EVENTS   "

        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            Dim fields As Fields = _cfg.Fields
            ' Setting DialogResult to Cancel before Close tells whoever opened the dialog that it
            ' was cancelled.
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
            _cfg.DialogForm.Close()
        End Sub

#End Region

    End Class
End Namespace
