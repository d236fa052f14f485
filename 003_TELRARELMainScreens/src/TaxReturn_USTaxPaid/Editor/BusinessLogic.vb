' Drives the tax return's US tax paid screen: it reacts to user events, works out which controls
' may be used, saves the record and opens the child editors for IRS and US state tax payments.
' Every method goes through the Configuration passed to the constructor to reach the screen
' fields, the data binder, the dialog form and refresh. Control access is built in layers:
' GetState reads the current field values into a State, RefreshState and the grid RefreshState
' methods turn that into state permissions, and Main_RefreshControlPermissions sets modal
' permissions from the binder's dirty flag. Value changes mark the binder dirty and then run both
' passes, and saves or child dialogs trigger a full or grid-only refresh.
Namespace TaxReturn_USTaxPaid.Editor
''' <summary>
''' Holds no data of its own beyond the configuration and the last computed State, so the screen's
''' values live in the fields and the data binder.
''' </summary>
Public Class BusinessLogic

#Region "Constructors"

    ''' <summary>
    ''' The configuration must be supplied here because every other member reads _cfg without
    ''' checking it for Nothing.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)

        _cfg = config

    End Sub

#End Region

#Region "Events"

    ''' <summary>
    ''' Opens the US state tax payment editor as a dialog for a new payment, passing only the
    ''' current TaxReturnID so the child record is tied to this return.
    ''' </summary>
    Public Sub MAIN_ADDTAXPAYMENT_USSTATEBUTTON_Click(sender As System.Object, e As System.EventArgs)

        Dim screenFields As Fields = _cfg.Fields

        Dim result As RalnoRo.WinForms.Layout.Screens.ScreenResult =
            RalnoRo.WinForms.Base.App.MainForm.OpenDialog(
                GetType(TaxPayment_USState.Editor.Configuration),
                New TaxPayment_USState.Editor.SpawnParameters With {
                    .TaxReturnID = _cfg.Fields.TaxReturnID
                }
            )

        'Only refresh on a successful save/close or delete
        If Not _cfg.DataBinder.IsDirty Then
            ' Refreshes only when the screen holds no unsaved changes, so a refresh can't throw
            ' away pending edits; with unsaved changes nothing is reloaded even if the child
            ' saved. Example: child saved (OK) and screen clean gives a refresh; child cancelled
            ' with no row version flag gives none.
            If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                'HasRowVersionValidation catches deleted child rows - cancels should not occur but are handled for safety
                _cfg.Refresh()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same flow as the US state add button, but it opens the IRS tax payment editor for the
    ''' current TaxReturnID.
    ''' </summary>
    Public Sub MAIN_ADDTAXPAYMENT_IRSBUTTON_Click(sender As System.Object, e As System.EventArgs)

        Dim screenFields As Fields = _cfg.Fields

        Dim result As RalnoRo.WinForms.Layout.Screens.ScreenResult =
            RalnoRo.WinForms.Base.App.MainForm.OpenDialog(
                GetType(TaxPayment_IRS.Editor.Configuration),
                New TaxPayment_IRS.Editor.SpawnParameters With {
                    .TaxReturnID = _cfg.Fields.TaxReturnID
                }
            )

        'Only refresh on a successful save/close or delete
        If Not _cfg.DataBinder.IsDirty Then
            ' Any result other than Cancel, or a Cancel that carries row version validation,
            ' reloads the whole screen when nothing is pending here.
            If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                'HasRowVersionValidation catches deleted child rows - cancels should not occur but are handled for safety
                _cfg.Refresh()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Keyboard shortcuts for the screen; F11 and F12 only highlight the cancel and save buttons,
    ''' while Alt+C and Alt+S actually run them.
    ''' </summary>
    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

        ' Errors follow the same pattern as the other handlers: a ScreenDataException passes its
        ' message, parameter text and user message to SetAbortAndClose, any other exception passes
        ' only itself.
        Try
            With _cfg
                ' F7 and F8 both move focus from the active control, passing False and True
                ' respectively to the configuration's SelectNextControl.
                If e.KeyCode = Keys.F7 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                ElseIf e.KeyCode = Keys.F8 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                ElseIf e.KeyCode = Keys.F12 Then
                    _cfg.Fields.MainSaveButton.Highlight()

                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    ' Save Button
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable Then
                        ' Focus moves to the save button before the save runs, so any control that
                        ' saves on losing focus has done so first; the save runs only when the
                        ' button's current permission is Enable.
                        .Fields.MainSaveButton.Select()
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If

                ElseIf e.KeyCode = Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()

                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    ' Cancel Button
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable Then
                        ' Cancel runs only when the cancel button is enabled, and it closes the
                        ' dialog with a Cancel result.
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If

                End If
            End With

        Catch ex As TELRAREL.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            ' Checked in Finally so a critical error is reported whether the abort flag was set by
            ' the catch above or earlier.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Prepares both payment grids on the main tab: each grid is initialised on first use, its
    ''' state permission is recomputed, and its data is reloaded only when needed.
    ''' </summary>
    Public Sub RefreshGrids_MainTab(sender As System.Object, e As System.EventArgs)

        'IRS
        If Not _cfg.Fields.TaxPayment_IRSGrid.IsInitialised Then _cfg.Fields.TaxPayment_IRSGrid.Initialise()
        ' State is refreshed before the data reload so the grid's permission reflects the current
        ' return values even when no reload happens.
        _cfg.BusinessLogic.RefreshState_TaxPayment_IRSGrid()
        ' Reloads when the screen is not yet initialised, the grid has unsaved changes, or its
        ' cached data reports invalid; otherwise the existing rows are kept.
        If Not _cfg.IsInitialised OrElse _cfg.Fields.TaxPayment_IRSGrid.IsDirty OrElse Not TaxPayment_IRSGrid_DATA.IsValid() Then
            _cfg.DataBinder.Refresh_TaxPayment_IRSGrid()
            _cfg.Fields.TaxPayment_IRSGrid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable
        End If

        'US State
        If Not _cfg.Fields.TaxPayment_USStateGrid.IsInitialised Then _cfg.Fields.TaxPayment_USStateGrid.Initialise()
        ' Same sequence for the US state grid, kept independent of the IRS grid so one grid can
        ' reload without the other.
        _cfg.BusinessLogic.RefreshState_TaxPayment_USStateGrid()
        If Not _cfg.IsInitialised OrElse _cfg.Fields.TaxPayment_USStateGrid.IsDirty OrElse Not TaxPayment_USStateGrid_DATA.IsValid() Then
            _cfg.DataBinder.Refresh_TaxPayment_USStateGrid()
            _cfg.Fields.TaxPayment_USStateGrid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable
        End If

    End Sub

#Region "Grid Refresh"

    ''' <summary>
    ''' Recomputes the IRS grid's state permission from a fresh State; it does not apply it, which
    ''' happens when Main_RefreshControlPermissions calls the grid's ApplyPermissionType.
    ''' </summary>
    Public Sub RefreshState_TaxPayment_IRSGrid()

        Try
            With _cfg.Fields
                Dim state As State = GetState()

                ' Reset first so a grid disabled by an earlier state becomes usable again once
                ' payments exist.
                .TaxPayment_IRSGrid.ControlPermissions.ResetState()

                'TaxReturn
                If state.HasNoTaxPayment_IRS Then .TaxPayment_IRSGrid.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disable

            End With

        Catch ex As TELRAREL.Common.Structures.ScreenDataException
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
    ''' US state counterpart of the IRS grid state refresh: reset, then disable when the return has
    ''' no US state payments.
    ''' </summary>
    Public Sub RefreshState_TaxPayment_USStateGrid()

        Try
            With _cfg.Fields
                Dim state As State = GetState()

                .TaxPayment_USStateGrid.ControlPermissions.ResetState()

                'TaxReturn
                If state.HasNoTaxPayment_USState Then .TaxPayment_USStateGrid.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disable

            End With

        Catch ex As TELRAREL.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

#End Region

#Region "Grid Events"

    ''' <summary>
    ''' Handles buttons inside IRS grid rows; only the edit button is acted on, and a row with no
    ''' TaxPaymentID is ignored so no editor opens for an empty row.
    ''' </summary>
    Public Sub TaxPayment_IRSGrid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)

        Dim screenFields As Fields = _cfg.Fields

        Select Case buttonName
            Case "TAXPAYMENT_IRSGRID_EDITTAXPAYMENT_IRSBUTTON"
                If row.Value(Fields.TaxPayment_IRSGrid_Columns.TaxPaymentID) IsNot Nothing Then
                    ' Opens the IRS payment editor for the row's TaxPaymentID, so it edits an
                    ' existing payment rather than creating one.
                    Dim result As RalnoRo.WinForms.Layout.Screens.ScreenResult =
                        RalnoRo.WinForms.Base.App.MainForm.OpenDialog(
                            GetType(TaxPayment_IRS.Editor.Configuration),
                            New TaxPayment_IRS.Editor.SpawnParameters With {
                                .TaxPaymentID = row.Value(Fields.TaxPayment_IRSGrid_Columns.TaxPaymentID)
                            }
                        )

                    'Only refresh on a successful save/close or delete
                    If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                        'HasRowVersionValidation catches deleted child rows - cancels should not occur but are handled for safety
                        If _cfg.DataBinder.IsDirty Then _cfg.DataBinder.Refresh_TaxPayment_IRSGrid() Else _cfg.Refresh()
                    End If
                End If
        End Select

    End Sub

    ''' <summary>
    ''' US state counterpart of the IRS grid button handler, opening the US state payment editor for
    ''' the row's TaxPaymentID.
    ''' </summary>
    Public Sub TaxPayment_USStateGrid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)

        Dim screenFields As Fields = _cfg.Fields

        Select Case buttonName
            Case "TAXPAYMENT_USSTATEGRID_EDITTAXPAYMENT_USSTATEBUTTON"
                If row.Value(Fields.TaxPayment_USStateGrid_Columns.TaxPaymentID) IsNot Nothing Then
                    Dim result As RalnoRo.WinForms.Layout.Screens.ScreenResult =
                        RalnoRo.WinForms.Base.App.MainForm.OpenDialog(
                            GetType(TaxPayment_USState.Editor.Configuration),
                            New TaxPayment_USState.Editor.SpawnParameters With {
                                .TaxPaymentID = row.Value(Fields.TaxPayment_USStateGrid_Columns.TaxPaymentID)
                            }
                        )

                    'Only refresh on a successful save/close or delete
                    If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                        'HasRowVersionValidation catches deleted child rows - cancels should not occur but are handled for safety
                        If _cfg.DataBinder.IsDirty Then _cfg.DataBinder.Refresh_TaxPayment_USStateGrid() Else _cfg.Refresh()
                    End If
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Makes a double-click on an IRS row act as the edit button. It fires when that button is
    ''' enabled, or when it is in View while being neither a data action nor modal-locked, so a
    ''' read-only user can still open the payment.
    ''' </summary>
    Friend Sub TaxPayment_IRSGrid_RowDoubleClick(sender As System.Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)

        Dim screenFields As Fields = _cfg.Fields

        If Fields.TaxPayment_IRSGrid_Columns.EditTaxPayment_IRSButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable OrElse
           (Fields.TaxPayment_IRSGrid_Columns.EditTaxPayment_IRSButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.View AndAlso Not Fields.TaxPayment_IRSGrid_Columns.EditTaxPayment_IRSButton.IsDataAction AndAlso Not Fields.TaxPayment_IRSGrid_Columns.EditTaxPayment_IRSButton.ControlPermissions.IsModal) Then
            'EditTaxPayment_IRSButton clicked
            TaxPayment_IRSGrid_ButtonClick(sender, "TAXPAYMENT_IRSGRID_EDITTAXPAYMENT_IRSBUTTON", row)
        End If

    End Sub
    ''' <summary>
    ''' Same double-click rule for US state rows, forwarding to the US state grid button handler
    ''' with the edit button's name.
    ''' </summary>
    Friend Sub TaxPayment_USStateGrid_RowDoubleClick(sender As System.Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)

        Dim screenFields As Fields = _cfg.Fields

        If Fields.TaxPayment_USStateGrid_Columns.EditTaxPayment_USStateButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable OrElse
           (Fields.TaxPayment_USStateGrid_Columns.EditTaxPayment_USStateButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.View AndAlso Not Fields.TaxPayment_USStateGrid_Columns.EditTaxPayment_USStateButton.IsDataAction AndAlso Not Fields.TaxPayment_USStateGrid_Columns.EditTaxPayment_USStateButton.ControlPermissions.IsModal) Then
            'EditTaxPayment_USStateButton clicked
            TaxPayment_USStateGrid_ButtonClick(sender, "TAXPAYMENT_USSTATEGRID_EDITTAXPAYMENT_USSTATEBUTTON", row)
        End If

    End Sub

#End Region

#Region "Fields"

#Region "IRSYNAnswerIDComboBox"

    ''' <summary>
    ''' Any change to the IRS answer marks the record dirty and reruns both permission passes, so
    ''' save is enabled and the add IRS button follows the new answer.
    ''' </summary>
    Public Sub IRSYNAnswerIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            With _cfg.Fields
                'Selected Value Changed    
                _cfg.DataBinder.IsDirty = True
                ' NotSet leaves the data fields' modal permissions alone and only updates the
                ' buttons and grids when the dirty flag has flipped.
                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.NotSet)
                RefreshState()

            End With

        Catch ex As TELRAREL.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

#End Region

#Region "USStateTaxYNAnswerIDComboBox"

    ''' <summary>
    ''' Same handling as the IRS answer: mark dirty, refresh modal permissions, then recompute
    ''' state, which governs the add US state button.
    ''' </summary>
    Public Sub USStateTaxYNAnswerIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            With _cfg.Fields
                'Selected Value Changed    
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.NotSet)
                RefreshState()

            End With

        Catch ex As TELRAREL.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

#End Region

#Region "USTaxYNAnswerIDComboBox"

    ''' <summary>
    ''' The US tax answer controls the other two answers, so its change also resets them before the
    ''' usual dirty and permission updates.
    ''' </summary>
    Public Sub USTaxYNAnswerIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            With _cfg.Fields
                'Selected Value Changed    
                If Not .USTaxYNAnswerIDComboBox.SelectedValue.HasValue Then .IRSYNAnswerIDComboBox.SelectedValue = Nothing
                If .USTaxYNAnswerIDComboBox.SelectedValue.HasValue Then .IRSYNAnswerIDComboBox.SelectedValue = Nothing
                If Not .USTaxYNAnswerIDComboBox.SelectedValue.HasValue Then .USStateTaxYNAnswerIDComboBox.SelectedValue = Nothing
                If .USTaxYNAnswerIDComboBox.SelectedValue.HasValue Then .USStateTaxYNAnswerIDComboBox.SelectedValue = Nothing
                ' Marked dirty after the dependent answers are cleared, so their own change
                ' handlers and this one leave the binder dirty.
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.NotSet)
                RefreshState()

            End With

        Catch ex As TELRAREL.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

#End Region

#End Region

#Region "RefreshControlPermissions"

    ''' <summary>
    ''' Sets the modal layer of control permissions from the binder's dirty flag; gridName is not
    ''' read here. The per-control block runs only when the dirty flag differs from its value on the
    ''' previous call, while save, cancel and grid permissions are updated on each call.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)

        With _cfg.Fields 
            ' Read once so all decisions below use the same dirty value even if a setter changes
            ' it mid-way.
            Dim isDirty As Boolean = _cfg.DataBinder.IsDirty

            'HasChanged te determine if ModalPermissionType calculation needs to be run again
            Static hasChanged As Boolean '- Has Changed variable should be used only for detecting changes on fields that have SQL untiliy functions(constraints / validations) - this is why buttons are omitted from the HasChanged check
            'CanAbort be used to run a check that may change the state of the screen and should redirect the user to either a blocking message (SetAbortAndClose) or a state/modal permissions change (via RefreshControlPermissions)
            Dim canAbort As Boolean = True

            ' hasChanged is a Static local, so it keeps its value between calls and starts False;
            ' the first call on a clean screen therefore skips the block. Example: clean then
            ' dirty runs the block once, a second dirty call skips it.
            If isDirty <> hasChanged Then
                hasChanged = isDirty

                Dim hasDataPermissionType As RalnoRo.WinForms.Security.PermissionType
                Dim noDataPermissionType As RalnoRo.WinForms.Security.PermissionType
                ' While dirty, data controls and grid edit buttons drop to View and the add
                ' buttons are Disabled, so no child record can be created while this one has
                ' unsaved changes; when clean, all of them are Enabled.
                If isDirty Then
                    hasDataPermissionType = RalnoRo.WinForms.Security.PermissionType.View
                    noDataPermissionType = RalnoRo.WinForms.Security.PermissionType.Disable
                Else
                    hasDataPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable
                    noDataPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable
                End If

                ' Client and Server both set the four data fields to the same value; NotSet leaves
                ' them as they were.
                If userInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.Client Then
                    'UserInteractionType.Client only includes user interaction - excludes buttons
                    .IRSYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = hasDataPermissionType
                    .USStateTaxYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = hasDataPermissionType
                    .USTaxPriorYearOverpaymentAmtTextBox.ControlPermissions.ModalPermissionType = hasDataPermissionType
                    .USTaxYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = hasDataPermissionType

                ElseIf userInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.NotSet Then
                    'Do nothing - This call (UserInteractionType.NotSet) is a Default Layout check & does not warrant any changes to these control's ModalPermissions

                ElseIf userInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.Server Then
                    'UserInteractionType.Server returns only changes due to Business Logic (Server Calls). Note: Some Server calls may require the Client (Screen) to run some of the code in the Last Server Call
                    .IRSYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = hasDataPermissionType
                    .USStateTaxYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = hasDataPermissionType
                    .USTaxPriorYearOverpaymentAmtTextBox.ControlPermissions.ModalPermissionType = hasDataPermissionType
                    .USTaxYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = hasDataPermissionType
                End If

                ' Add buttons use the no-data value, so they are disabled rather than merely
                ' viewable while changes are pending.
                .Main_AddTaxPayment_USStateButton.ControlPermissions.ModalPermissionType = noDataPermissionType
                .Main_AddTaxPayment_IRSButton.ControlPermissions.ModalPermissionType = noDataPermissionType

                'Grid rows (Generally will be the same as above but included seperately to support custom business logic if required)
                Fields.TaxPayment_IRSGrid_Columns.EditTaxPayment_IRSButton.ControlPermissions.ModalPermissionType = hasDataPermissionType
                Fields.TaxPayment_USStateGrid_Columns.EditTaxPayment_USStateButton.ControlPermissions.ModalPermissionType = hasDataPermissionType

            End If

            ' With canAbort left True here, save is enabled exactly when there are unsaved
            ' changes.
            If isDirty AndAlso canAbort Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disable
            End If

            ' The caption switches to "&Cancel", with C as its access key, only while dirty;
            ' otherwise ResetCaption restores the button's default text.
            If Not isDirty Then
                .MainCancelButton.ResetCaption()
            Else
                .MainCancelButton.Caption = "&Cancel"
            End If

            .MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable


            ' Applying grid permissions here also applies the state permissions set by the grid
            ' RefreshState methods.
            .TaxPayment_IRSGrid.ApplyPermissionType()
            .TaxPayment_USStateGrid.ApplyPermissionType()

        End With

    End Sub

#End Region

#Region "State Methods"

    ''' <summary>
    ''' Builds a State from the current field values; each flag is computed fresh, so callers must
    ''' call this again after fields change.
    ''' </summary>
    Protected Function GetState() As State

        With _cfg.Fields
            ' An answer counts as not yes when nothing is selected, or when ExactMatch against
            ' True fails on the selected row's ISYES field; OrElse keeps SelectedDataRow from
            ' being read when there is no selection.
            Return New State(Not .TaxReturnID.HasValue,
                             .TaxReturnID.HasValue,
                             TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(.HasTaxPayment_IRS, False),
                             TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(.HasTaxPayment_USState, False),
                             (Not .IRSYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(.IRSYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.YNAnswer.Fields.ISYES), True)),
                             TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(.IsNotValidNationality, True),
                             TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True),
                             (Not .USStateTaxYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(.USStateTaxYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.YNAnswer.Fields.ISYES), True)),
                             (Not .USTaxYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(.USTaxYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.YNAnswer.Fields.ISYES), True)))
        End With

    End Function

    ''' <summary>
    ''' Last State computed by RefreshState, exposed through CurrentState; the grid state methods
    ''' compute their own and don't update it.
    ''' </summary>
    Private _currentState As State

    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property

    ''' <summary>
    ''' Recomputes the state layer of permissions for the save button, the three answer combo boxes
    ''' and both add buttons. All are reset first, then every rule whose condition holds sets its
    ''' control, so conditions combine as an OR and order doesn't matter.
    ''' </summary>
    Public Sub RefreshState()

        Try
            With _cfg.Fields
                _currentState = GetState()

                ' Resetting before the rules lets a control regain access once its blocking
                ' condition is gone; the overpayment textbox is not touched here.
                .MainSaveButton.ControlPermissions.ResetState()
                .IRSYNAnswerIDComboBox.ControlPermissions.ResetState()
                .USStateTaxYNAnswerIDComboBox.ControlPermissions.ResetState()
                .USTaxYNAnswerIDComboBox.ControlPermissions.ResetState()
                .Main_AddTaxPayment_USStateButton.ControlPermissions.ResetState()
                .Main_AddTaxPayment_IRSButton.ControlPermissions.ResetState()

                ' A final return or an invalid nationality puts all three answers and save in
                ' View. If US tax isn't answered yes, the IRS and US state answers are locked in
                ' View while the US tax answer itself stays editable.
                If _currentState.IsNotValidNationality Then .IRSYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.View
                If _currentState.TaxReturnStatusID_IsFinal Then .IRSYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.View
                If _currentState.USTaxYNAnswerID_IsNotYes Then .IRSYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.View
                If _currentState.IsNotValidNationality Then .USStateTaxYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.View
                If _currentState.TaxReturnStatusID_IsFinal Then .USStateTaxYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.View
                If _currentState.USTaxYNAnswerID_IsNotYes Then .USStateTaxYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.View
                If _currentState.IsNotValidNationality Then .USTaxYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.View
                If _currentState.TaxReturnStatusID_IsFinal Then .USTaxYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.View
                If _currentState.IsNotValidNationality Then .MainSaveButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.View
                If _currentState.TaxReturnStatusID_IsFinal Then .MainSaveButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.View
                ' Add buttons are Disabled rather than View: the US state add button also needs
                ' the US state answer to be yes, and the IRS add button needs the IRS answer to be
                ' yes.
                If _currentState.IsNotValidNationality Then .Main_AddTaxPayment_USStateButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disable
                If _currentState.TaxReturnStatusID_IsFinal Then .Main_AddTaxPayment_USStateButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disable
                If _currentState.USStateTaxYNAnswerID_IsNotYes Then .Main_AddTaxPayment_USStateButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disable
                If _currentState.IRSYNAnswerID_IsNotYes Then .Main_AddTaxPayment_IRSButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disable
                If _currentState.IsNotValidNationality Then .Main_AddTaxPayment_IRSButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disable
                If _currentState.TaxReturnStatusID_IsFinal Then .Main_AddTaxPayment_IRSButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disable

                ' Applied last so each control takes the combined result of all rules in one step.
                .IRSYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .USStateTaxYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .USTaxYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .Main_AddTaxPayment_USStateButton.ControlPermissions.ApplyPermissionType()
                .Main_AddTaxPayment_IRSButton.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()

            End With

        Catch ex As TELRAREL.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

#End Region

#Region "Save"

    ''' <summary>
    ''' Saves only when the save button's permission is Enable, and only when the binder reports
    ''' that a pre-save step is wanted; otherwise the click does nothing.
    ''' </summary>
    Public Sub MainSaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        'Check if all should be saved
        Dim saveAll As Boolean = True

        With _cfg.Fields
            If .MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable Then
                ' Main Save Button
                'Pre Save Method - Custom Dialog Code Here - Dialogs are run via a CustomDialog object that is returned either instantly (ByVal) or will be run in a loop until Nothing is returned (ByRef)
                If _cfg.DataBinder.Main_PreSave Then
                    Try
                        ' Custom pre-save code can stop the save; a failed result shows its
                        ' message if it has one and exits before anything is written.
                        _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
                        If Not _cfg.CustomMethodResult.Success Then
                            If _cfg.CustomMethodResult.HasMessage Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                            Exit Sub
                        End If
                    Catch ex As Exception
                        ' Exceptions from custom pre-save code are logged and shown to the user,
                        ' and the save is abandoned rather than letting the error reach the
                        ' screen's critical error path.
                        MainForm.LogCustomMethodException(ex)
                        MessageBoxHelper.ShowOK(String.Format("{0} performing the pre save action:{1}{2}{3}", "An error occurred while", vbCrLf, vbCrLf, ex.Message), False)
                        Exit Sub
                    End Try

                    'Save
                    'anySaved allows Focus to return back to Save if other controls save on a SelectedValueChanged / SelectedIndexChanged event - otherwise, unless their event is executed after the control has lost / regained focus, they will not save
                    Dim anySaved As Boolean = _cfg.DataBinder.Main_Save()

                    'CloseOnSave or ResetOnSave will call the full screen save when ResetOnSave is set to true
                    If anySaved And saveAll Then
                        ' After a successful save the dialog is given an OK result when
                        ' close-on-save is set; without close or reset mode the screen
                        ' reinitialises for the same TaxReturnID, which is copied into the spawn
                        ' parameters so the reload finds the record.
                        If _cfg.IsCloseOnSave Then
                            CType(_cfg.DialogForm, System.Windows.Forms.Form).DialogResult = System.Windows.Forms.DialogResult.OK

                        ElseIf Not _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False
                            _cfg.SpawnParameters.TaxReturnID = .TaxReturnID
                            _cfg.Refresh()
                        End If

                    End If

                    ' Reset mode runs its own reinitialise and refresh, and this check sits
                    ' outside the branch above, so a screen with both close and reset set gets the
                    ' OK result and the refresh.
                    If anySaved And saveAll AndAlso _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If

                End If
            End If
        End With

    End Sub

#End Region

#Region "Cancel"

    ''' <summary>
    ''' Closes the dialog with a Cancel result whether or not changes are pending; no save or
    ''' confirmation happens here.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        With _cfg.Fields
            CType(_cfg.DialogForm, System.Windows.Forms.Form).DialogResult = System.Windows.Forms.DialogResult.Cancel
            CType(_cfg.DialogForm, System.Windows.Forms.Form).Close()
        End With

    End Sub

#End Region

    ''' <summary>
    ''' Set once in the constructor; it is the only route from this class to the screen's fields,
    ''' binder, dialog form and refresh.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#End Region

End Class
End Namespace
