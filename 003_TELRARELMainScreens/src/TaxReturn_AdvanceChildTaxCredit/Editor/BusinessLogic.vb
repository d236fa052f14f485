' Drives the advance child tax credit editor screen: it opens the child TaxAdvanceChildTaxCredit
' editor from the add button or the grid, handles function-key shortcuts, and keeps the grid and
' control permissions in line with the data. A combobox change marks the binder dirty, recomputes
' modal permissions and then state permissions, while grid refreshes apply the grid's state before
' reloading its data. Child dialogs trigger either a full refresh or a grid-only reload, depending
' on whether this screen has unsaved changes.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxReturn_AdvanceChildTaxCredit.Editor

    Public Class BusinessLogic

        ''' <summary>
        ''' Shared screen configuration: fields, data binder, dialog form and the abort-and-close
        ''' flags used by every handler.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Set only by RefreshState; RefreshState_Grid computes its own State without storing it.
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

        ' Manage flow of scenarios and call methods to implement functional requirements.

#Region "Initialisations"

#Region "Additional"

#End Region

#End Region

#Region "User Interaction"

#Region "Additional"

        ''' <summary>
        ''' Opens the child editor for the current tax return. It then refreshes only if this screen
        ''' has no unsaved changes and the dialog was not cancelled or reported row-version
        ''' validation. With unsaved changes nothing is reloaded, unlike the grid edit path, which
        ''' falls back to a grid-only reload.
        ''' </summary>
        Public Sub MAIN_ADDTAXADVANCECHILDTAXCREDITBUTTON_Click(sender As Object, e As EventArgs)

            Dim fields = _cfg.Fields
            Dim screenResult = App.MainForm.OpenDialog(GetType(Screens.TaxAdvanceChildTaxCredit.Editor.Configuration), New Screens.TaxAdvanceChildTaxCredit.Editor.SpawnParameters With {.TaxReturnID = _cfg.Fields.TaxReturnID})
            If Not _cfg.DataBinder.IsDirty Then
                If screenResult.Result <> DialogResult.Cancel OrElse screenResult.HasRowVersionValidation Then
                    _cfg.Refresh()
                End If
            End If

        End Sub

#End Region

#Region "KeyDown"

        ''' <summary>
        ''' The shortcuts form an if-else chain, so only the first matching key acts. F7 and F8 move
        ''' focus backward and forward, and F12 and F11 highlight save and cancel. Alt+S and Alt+C
        ''' click save and cancel only when their permission is exactly Enabled, not EnabledELA.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)

            Try

                With _cfg

                    If e.KeyCode = Keys.F7 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    Else
                        If e.KeyCode = Keys.F8 Then
                            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                        Else
                            If e.KeyCode = Keys.F12 Then
                                _cfg.Fields.MainSaveButton.Highlight()
                            Else
                                If e.Alt And e.KeyCode = Keys.S Then
                                    If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                                        _cfg.Fields.MainSaveButton.Select()
                                        ' Called with Nothing for sender and e, so the custom
                                        ' pre-save method receives Nothing too.
                                        _cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                                    End If
                                Else
                                    If e.KeyCode = Keys.F11 Then
                                        _cfg.Fields.MainCancelButton.Highlight()
                                    Else
                                        If e.Alt And e.KeyCode = Keys.C Then
                                            If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                                                _cfg.Fields.MainCancelButton.Select()
                                                _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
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

#End Region

#Region "Grid_"

        ''' <summary>
        ''' Initialises the grid once, applies its state permission, then reloads rows only when the
        ''' screen is not yet initialised, the grid is dirty or Grid_DATA is no longer valid. The
        ''' grid dependency permission is set to Enabled only on that reload path.
        ''' </summary>
        Public Sub RefreshGrids_MainTab(Optional sender As Object = Nothing, Optional e As EventArgs = Nothing)

            If Not _cfg.Fields.Grid.IsInitialised Then
                _cfg.Fields.Grid.Initialise()
            End If

            'Refresh State
            _cfg.BusinessLogic.RefreshState_Grid()

            'Refresh Grid
            If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
                _cfg.DataBinder.Refresh_Grid()
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
            End If

        End Sub

        Public Sub RefreshState_Grid()

            Try

                With _cfg.Fields

                    ' Uses a fresh State rather than _currentState, so it reflects the fields even
                    ' if RefreshState has not run.
                    Dim state = GetState()

                    .Grid.ControlPermissions.ResetState()

                    ' The grid is hidden when HasTaxAdvanceChildTaxCredit is exactly False;
                    ' otherwise the state permission is left as ResetState put it.
                    If state.HasNoTaxAdvanceChildTaxCredit Then
                        .Grid.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.NotVisible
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

        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)

            With _cfg.Fields

                ' Only the edit button name is handled; any other button name does nothing.
                Select Case buttonName

                    Case "GRID_EDITTAXADVANCECHILDTAXCREDITBUTTON"

                        ' A row with no TaxAdvanceChildTaxCreditID is ignored, so no dialog opens
                        ' for it.
                        If row.Value(Fields.Grid_Columns.TaxAdvanceChildTaxCreditID) Is Nothing Then
                        Else
                            Dim screenResult2 = App.MainForm.OpenDialog(GetType(Screens.TaxAdvanceChildTaxCredit.Editor.Configuration), New Screens.TaxAdvanceChildTaxCredit.Editor.SpawnParameters With {.TaxAdvanceChildTaxCreditID = row.Value(Fields.Grid_Columns.TaxAdvanceChildTaxCreditID)})
                            If screenResult2.Result <> DialogResult.Cancel OrElse screenResult2.HasRowVersionValidation Then
                                ' With unsaved changes only the grid is reloaded, so the rest of
                                ' the screen is not refreshed; otherwise the whole screen
                                ' refreshes.
                                If _cfg.DataBinder.IsDirty Then _cfg.DataBinder.Refresh_Grid() Else _cfg.Refresh()
                            End If
                        End If

                End Select

            End With

        End Sub

        Friend Sub Grid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)

            With _cfg.Fields

                ' Double-click opens the row when the edit button is Enabled, or when it is
                ' EnabledELA and is neither a data action nor modal.
                If (Fields.Grid_Columns.EditTaxAdvanceChildTaxCreditButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled _
                OrElse (Fields.Grid_Columns.EditTaxAdvanceChildTaxCreditButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledELA _
                AndAlso Not (Fields.Grid_Columns.EditTaxAdvanceChildTaxCreditButton.IsDataAction OrElse Fields.Grid_Columns.EditTaxAdvanceChildTaxCreditButton.ControlPermissions.IsModal))) Then
                    'Allow normal users to edit the row, but not Data Admin
                    Grid_ButtonClick(sender, "GRID_EDITTAXADVANCECHILDTAXCREDITBUTTON", row)
                End If

            End With

        End Sub

#End Region

#Region "(General Update)"

        Public Sub AdvanceChildTaxCreditYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            'All ControlTypes (update)

            Try

                With _cfg.Fields

                    ' Order matters: the binder is marked dirty before the modal permissions read
                    ' IsDirty, and the state permissions are recomputed from the new selection
                    ' afterwards.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.ControlUpdate)
                    RefreshState()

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


#End Region

#End Region

#Region "Business Logic"

#Region "Permissions"

        ''' <summary>
        ''' Sets modal permissions from the binder's dirty flag and applies them to the grid.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

            With _cfg.Fields

                ' Static keeps the last dirty flag seen by this instance, so the modal block runs
                ' only when IsDirty changes. It starts False, so a first call on a clean binder
                ' skips the block. When a combobox change makes the binder dirty, the add button
                ' becomes NotVisible and the grid edit button becomes EnabledELA, and later dirty
                ' calls skip the block.
                Static permissionClean As Boolean
                Dim isDirty = _cfg.DataBinder.IsDirty
                Dim cleanOnSave = True
                If isDirty <> permissionClean Then
                    permissionClean = isDirty
                    Dim modalPermissionReadOnly As RalnoRo.WinForms.Security.PermissionType
                    Dim subGridModalPermissionReadOnly As RalnoRo.WinForms.Security.PermissionType
                    If isDirty Then
                        modalPermissionReadOnly = RalnoRo.WinForms.Security.PermissionType.EnabledELA
                        subGridModalPermissionReadOnly = RalnoRo.WinForms.Security.PermissionType.NotVisible
                    Else
                        modalPermissionReadOnly = RalnoRo.WinForms.Security.PermissionType.Enabled
                        subGridModalPermissionReadOnly = RalnoRo.WinForms.Security.PermissionType.Enabled
                    End If
                    ' ControlUpdate leaves the combobox's modal permission as it was; grid edits
                    ' and sub-screen updates set it to the dirty-dependent value.
                    Select Case userInteractionType
                        Case UserInteractionType.GridEdit
                            .AdvanceChildTaxCreditYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = modalPermissionReadOnly
                        Case UserInteractionType.ControlUpdate
                        Case UserInteractionType.SubScreenUpdate
                            .AdvanceChildTaxCreditYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = modalPermissionReadOnly
                    End Select
                    .Main_AddTaxAdvanceChildTaxCreditButton.ControlPermissions.ModalPermissionType = subGridModalPermissionReadOnly
                    Fields.Grid_Columns.EditTaxAdvanceChildTaxCreditButton.ControlPermissions.ModalPermissionType = modalPermissionReadOnly
                End If

                ' The save button is visible only while the binder is dirty. The cancel button
                ' stays enabled, with its caption set to &Cancel while dirty and reset otherwise.
                If isDirty AndAlso cleanOnSave Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.NotVisible
                End If

                If isDirty Then
                    .MainCancelButton.Caption = "&Cancel"
                Else
                    .MainCancelButton.ResetCaption()
                End If
                .MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

                ' Only the grid is applied here; RefreshState applies the combobox, add and save
                ' buttons.
                .Grid.ApplyPermissionType()

            End With

        End Sub

#End Region

#Region "Save"

#End Region

#Region "Close"

#End Region

#End Region

    End Class

End Namespace
