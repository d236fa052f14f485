' Drives the tax return nationality editor screen: it reacts to control changes, clears answers
' that depend on a changed answer, and decides which controls are enabled, read-only or invisible.
' Each change handler marks the data binder dirty, then calls Main_RefreshControlPermissions to
' set the save and cancel buttons from the dirty flag. Handlers whose control feeds GetState then
' also call RefreshState, which rebuilds the State snapshot and reapplies per-control permissions.
' Save and cancel close or reload the dialog through the shared configuration object. Failures in
' most handlers go through SetAbortAndClose, and the Finally block reports a critical screen error
' once that flag is set.
Imports System
Imports System.Data.Common
Imports TELRAREL.Common.Constants
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.Shared.Constants
Imports RalnoRo.WinForms.Helpers

Imports TELRAREL.Common.DAL.Silos
Imports RalnoRo.WinForms.Base
Imports RalnoRo.Utilities.Helpers
Imports Telerik.WinControls.UI
Imports TELRAREL.Common

Namespace TaxReturn_Nationality.Editor

''' <summary>
''' Holds no data of its own beyond the latest State snapshot. Everything else (controls, data
''' binder, dialog, spawn parameters) is reached through the configuration passed to the
''' constructor.
''' </summary>
Public Class BusinessLogic

    ''' <summary>
    ''' Shared screen configuration. It is the only route to the screen's fields, data binder and
    ''' dialog form, so every method here depends on it being set.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Snapshot built by GetState on the latest RefreshState call. It is replaced there and nowhere
    ''' else in this class.
    ''' </summary>
    Private _currentState As State

    ''' <summary>
    ''' Exposes the last computed State so other screen code can read the same conditions that drove
    ''' the current control permissions.
    ''' </summary>
    Friend ReadOnly Property CurrentState() As State
        Get
            Return _currentState
        End Get
    End Property

    ''' <summary>
    ''' The configuration is stored as is and is not checked for Nothing, so a missing configuration
    ''' fails at the first handler call.
    ''' </summary>
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Hands the clear-proforma action to the screen's custom methods. Unlike the other handlers,
    ''' it logs an exception instead of aborting and closing the screen.
    ''' </summary>
    Public Sub Main_ClearProformaInfoButton_Click(sender As Object, e As EventArgs)
        Dim cMembers = _cfg.Fields

        Try
            ' The result is stored on the shared configuration, so other code reading
            ' CustomMethodResult sees the outcome of this last custom call.
            _cfg.CustomMethodResult = _cfg.CustomMethods.Main_ClearProformaInfoButton_Click(sender, e)

            ' A message box appears only when the custom method returned a user message. A silent
            ' result shows nothing.
            If _cfg.CustomMethodResult.HasMessage Then
                MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
            End If

        Catch ex As Exception
            ' The source label and method name are passed so the log entry identifies which custom
            ' handler threw.
            MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_Nationality\TaxReturn_Nationality.Editor\BusinessLogic.vb", "Main_ClearProformaInfoButton_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Maps function keys and Alt shortcuts to navigation, highlighting, save and cancel. Keys not
    ''' listed fall through without effect.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)

        Dim cMembers = _cfg.Fields

        Try

            With _cfg
                ' The branches are tested in order and only the first match runs. For example,
                ' Alt+F7 is handled as F7 because the KeyCode test comes before any Alt test.
                If e.KeyCode = Keys.F7 Then

                    ' False moves focus backwards from the active control, so F7 steps to the
                    ' previous control and F8 to the next.
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

                ElseIf e.KeyCode = Keys.F8 Then

                    ' True moves focus forward to the next control.
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

                ElseIf e.KeyCode = Keys.F12 Then

                    ' F12 only highlights the save button. It does not save, which leaves the user
                    ' to confirm with Alt+S or a click.
                    _cfg.Fields.MainSaveButton.Highlight()

                ElseIf e.Alt And e.KeyCode = Keys.S Then

                    ' In VB the comparison binds tighter than And, so this reads as Alt held and S
                    ' pressed. Saving by shortcut is allowed only while the save button's current
                    ' permission is Enabled.
                    If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then

                        _cfg.Fields.MainSaveButton.Select()
                        ' Selecting the button first moves focus off the edited control before the
                        ' save runs. MainSaveButton_Click checks the permission again itself.
                        _cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)

                    End If

                ElseIf e.KeyCode = Keys.F11 Then

                    ' F11 mirrors F12 for the cancel button: it highlights it without cancelling.
                    _cfg.Fields.MainCancelButton.Highlight()

                ElseIf e.Alt And e.KeyCode = Keys.C Then

                    If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then

                        _cfg.Fields.MainCancelButton.Select()
                        ' Cancel by shortcut closes the dialog with a Cancel result. There is no
                        ' dirty check, so unsaved edits are dropped.
                        _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)

                    End If

                End If
            End With

        Catch ex As TELRAREL.Common.Structures.ScreenDataException
            ' Screen data errors carry extra parameter text and a user-facing message, which are
            ' passed on so the abort can show them.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            ' Any other exception aborts and closes the screen with only the exception itself.
            _cfg.SetAbortAndClose(ex)

        Finally
            ' Finally runs whether or not this call threw. If the abort flag was already set
            ' earlier, the critical error is still reported here.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If

        End Try

    End Sub

    ''' <summary>
    ''' This answer feeds no State condition, so the handler only marks the page dirty and refreshes
    ''' the save and cancel buttons, without calling RefreshState.
    ''' </summary>
    Public Sub ExpatriatedYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Dim cMembers = _cfg.Fields

        Try
            'code this static control code. If  changing the non-static control the required logic will come from the ScreenSpec
            _cfg.DataBinder.IsDirty = True

            ' Passing None refreshes the buttons from the new dirty flag. That makes the save
            ' button visible and enabled and changes the cancel caption.
            Main_RefreshControlPermissions(UserInteractionType.None)

        Catch ex As TELRAREL.Common.Structures.ScreenDataException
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
    ''' The green card answer controls the US residence and US income answers. Both of those are
    ''' cleared on every change before the state is rebuilt.
    ''' </summary>
    Public Sub GreenCardYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Dim cMembers = _cfg.Fields

        Try
            'code this static control code. If  changing the non-static control the required logic will come from the ScreenSpec
            With cMembers
                ' The HasValue and Not HasValue tests come in pairs, so together they clear the
                ' lived-in-US answer on every change, whether the green card answer was just set
                ' or just emptied. The same holds for the US income answer below.
                If Not cMembers.GreenCardYNAnswerIDComboBox.SelectedValue.HasValue Then
                    cMembers.LivedUSYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If cMembers.GreenCardYNAnswerIDComboBox.SelectedValue.HasValue Then
                    cMembers.LivedUSYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If Not cMembers.GreenCardYNAnswerIDComboBox.SelectedValue.HasValue Then
                    cMembers.USIncomeYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If cMembers.GreenCardYNAnswerIDComboBox.SelectedValue.HasValue Then
                    cMembers.USIncomeYNAnswerIDComboBox.SelectedValue = Nothing
                End If
            End With
            ' Dirty is set after the dependent fields are cleared, so the save button reflects the
            ' whole change.
            _cfg.DataBinder.IsDirty = True


            Main_RefreshControlPermissions(UserInteractionType.None)

            ' RefreshState runs last so GetState reads the values as they stand after clearing.
            ' For example, with green card answered No, USIncome stops being read-only.
            RefreshState()

        Catch ex As TELRAREL.Common.Structures.ScreenDataException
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
    ''' A date has no effect on any State condition, so only the dirty flag and the save and cancel
    ''' buttons are updated.
    ''' </summary>
    Public Sub LivedUSEndDateDatePicker_ValueChanged(sender As Object, e As EventArgs)
        Dim cMembers = _cfg.Fields

        Try
            'code this static control code. If  changing the non-static control the required logic will come from the ScreenSpec
            _cfg.DataBinder.IsDirty = True

            Main_RefreshControlPermissions(UserInteractionType.None)

        Catch ex As TELRAREL.Common.Structures.ScreenDataException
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
    ''' Same handling as the end date: it marks the page dirty and refreshes the buttons, without
    ''' rebuilding the state.
    ''' </summary>
    Public Sub LivedUSStartDateDatePicker_ValueChanged(sender As Object, e As EventArgs)
        Dim cMembers = _cfg.Fields

        Try
            'code this static control code. If  changing the non-static control the required logic will come from the ScreenSpec
            _cfg.DataBinder.IsDirty = True

            Main_RefreshControlPermissions(UserInteractionType.None)

        Catch ex As TELRAREL.Common.Structures.ScreenDataException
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
    ''' The lived-in-US answer decides whether the start and end dates are editable. Both dates are
    ''' cleared on any change to it.
    ''' </summary>
    Public Sub LivedUSYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Dim cMembers = _cfg.Fields

        Try
            'code this static control code. If  changing the non-static control the required logic will come from the ScreenSpec
            With cMembers
                ' Paired tests again clear the end date, and then the start date, in every case. A
                ' user who switches from Yes to No and back must re-enter both dates.
                If Not cMembers.LivedUSYNAnswerIDComboBox.SelectedValue.HasValue Then
                    cMembers.LivedUSEndDateDatePicker.Value = Nothing
                End If
                If cMembers.LivedUSYNAnswerIDComboBox.SelectedValue.HasValue Then
                    cMembers.LivedUSEndDateDatePicker.Value = Nothing
                End If
                If Not cMembers.LivedUSYNAnswerIDComboBox.SelectedValue.HasValue Then
                    cMembers.LivedUSStartDateDatePicker.Value = Nothing
                End If
                If cMembers.LivedUSYNAnswerIDComboBox.SelectedValue.HasValue Then
                    cMembers.LivedUSStartDateDatePicker.Value = Nothing
                End If
            End With
            _cfg.DataBinder.IsDirty = True


            Main_RefreshControlPermissions(UserInteractionType.None)

            ' After RefreshState, the date pickers become read-only unless the lived-in-US answer
            ' is Yes.
            RefreshState()

        Catch ex As TELRAREL.Common.Structures.ScreenDataException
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
    ''' Nationality countries form a chain: the second country is only kept while a first country is
    ''' chosen.
    ''' </summary>
    Public Sub NationalityCountry1IDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Dim cMembers = _cfg.Fields

        Try
            'code this static control code. If  changing the non-static control the required logic will come from the ScreenSpec
            With cMembers
                ' Only an emptied first country clears the second. Changing from one country to
                ' another keeps the second.
                If Not cMembers.NationalityCountry1IDComboBox.SelectedValue.HasValue Then
                    cMembers.NationalityCountry2IDComboBox.SelectedValue = Nothing
                End If
            End With
            _cfg.DataBinder.IsDirty = True


            Main_RefreshControlPermissions(UserInteractionType.None)

            RefreshState()

        Catch ex As TELRAREL.Common.Structures.ScreenDataException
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
    ''' Continues the country chain: emptying the second country clears the third.
    ''' </summary>
    Public Sub NationalityCountry2IDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Dim cMembers = _cfg.Fields

        Try
            'code this static control code. If  changing the non-static control the required logic will come from the ScreenSpec
            With cMembers
                ' For example, clearing country 1 clears country 2 through the handler above. The
                ' third country is cleared only when country 2 itself becomes empty.
                If Not cMembers.NationalityCountry2IDComboBox.SelectedValue.HasValue Then
                    cMembers.NationalityCountry3IDComboBox.SelectedValue = Nothing
                End If
            End With
            _cfg.DataBinder.IsDirty = True


            Main_RefreshControlPermissions(UserInteractionType.None)

            RefreshState()

        Catch ex As TELRAREL.Common.Structures.ScreenDataException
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
    ''' Nothing follows the third country in the chain and it feeds no State condition, so only the
    ''' dirty flag and the buttons are updated.
    ''' </summary>
    Public Sub NationalityCountry3IDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Dim cMembers = _cfg.Fields

        Try
            'code this static control code. If  changing the non-static control the required logic will come from the ScreenSpec
            _cfg.DataBinder.IsDirty = True

            Main_RefreshControlPermissions(UserInteractionType.None)

        Catch ex As TELRAREL.Common.Structures.ScreenDataException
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
    ''' The nationality type is at the top of the dependency chain. Any change clears the green card
    ''' answer, the lived-in-US answer and the first nationality country.
    ''' </summary>
    Public Sub NationalityTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Dim cMembers = _cfg.Fields

        Try
            'code this static control code. If  changing the non-static control the required logic will come from the ScreenSpec
            With cMembers
                ' As in the other handlers, each HasValue and Not HasValue pair together clears
                ' its dependent in every case. So all three dependents are reset whenever the type
                ' changes.
                If Not cMembers.NationalityTypeIDComboBox.SelectedValue.HasValue Then
                    cMembers.GreenCardYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If cMembers.NationalityTypeIDComboBox.SelectedValue.HasValue Then
                    cMembers.GreenCardYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If Not cMembers.NationalityTypeIDComboBox.SelectedValue.HasValue Then
                    cMembers.LivedUSYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If cMembers.NationalityTypeIDComboBox.SelectedValue.HasValue Then
                    cMembers.LivedUSYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If Not cMembers.NationalityTypeIDComboBox.SelectedValue.HasValue Then
                    cMembers.NationalityCountry1IDComboBox.SelectedValue = Nothing
                End If
                If cMembers.NationalityTypeIDComboBox.SelectedValue.HasValue Then
                    cMembers.NationalityCountry1IDComboBox.SelectedValue = Nothing
                End If
            End With
            _cfg.DataBinder.IsDirty = True


            Main_RefreshControlPermissions(UserInteractionType.None)

            ' Rebuilding the state after the clears makes, for example, an American type set
            ' country 1 and the lived-in-US answer read-only.
            RefreshState()

        Catch ex As TELRAREL.Common.Structures.ScreenDataException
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
    ''' This answer feeds no State condition, so only the dirty flag and the save and cancel buttons
    ''' are updated.
    ''' </summary>
    Public Sub UserDependentYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Dim cMembers = _cfg.Fields

        Try
            'code this static control code. If  changing the non-static control the required logic will come from the ScreenSpec
            _cfg.DataBinder.IsDirty = True

            Main_RefreshControlPermissions(UserInteractionType.None)

        Catch ex As TELRAREL.Common.Structures.ScreenDataException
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
    ''' The US income answer is not read by GetState. Its editability is decided from the green card
    ''' answer, so this handler does not rebuild the state.
    ''' </summary>
    Public Sub USIncomeYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Dim cMembers = _cfg.Fields

        Try
            'code this static control code. If  changing the non-static control the required logic will come from the ScreenSpec
            _cfg.DataBinder.IsDirty = True

            Main_RefreshControlPermissions(UserInteractionType.None)

        Catch ex As TELRAREL.Common.Structures.ScreenDataException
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
    ''' The visa type decides whether the free-text visa description is editable. The text is
    ''' cleared on every change of type.
    ''' </summary>
    Public Sub VisaTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Dim cMembers = _cfg.Fields

        Try
            'code this static control code. If  changing the non-static control the required logic will come from the ScreenSpec
            With cMembers
                ' The two tests together always clear the visa text, even when switching between
                ' two types that both allow free text.
                If Not cMembers.VisaTypeIDComboBox.SelectedValue.HasValue Then
                    cMembers.VisaTypeTextTextBox.Value = Nothing
                End If
                If cMembers.VisaTypeIDComboBox.SelectedValue.HasValue Then
                    cMembers.VisaTypeTextTextBox.Value = Nothing
                End If
            End With
            _cfg.DataBinder.IsDirty = True


            Main_RefreshControlPermissions(UserInteractionType.None)

            RefreshState()

        Catch ex As TELRAREL.Common.Structures.ScreenDataException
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
    ''' Typing in the visa text only marks the page dirty and refreshes the buttons. It never
    ''' changes which controls are read-only.
    ''' </summary>
    Public Sub VisaTypeTextTextBox_TextChanged(sender As Object, e As EventArgs)
        Dim cMembers = _cfg.Fields

        Try
            'code this static control code. If  changing the non-static control the required logic will come from the ScreenSpec
            _cfg.DataBinder.IsDirty = True

            Main_RefreshControlPermissions(UserInteractionType.None)

        Catch ex As TELRAREL.Common.Structures.ScreenDataException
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
    ''' If something has changed that should impact the permission of a control etc...It goes in here! (This is the UI Handling)
    ''' </summary>
    ''' <remarks></remarks>
    ''' <param name="userInteractionType">This might be removed in the future from this class</param>
    Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
        ' Sets the modal permission layer for the save and cancel buttons. RefreshState sets a
        ' separate state layer on the same controls.
        Dim cMembers = _cfg.Fields

        ' The dirty flag read here is the one the change handlers set just before calling this
        ' method, so the order in those handlers matters.
        Dim pageIsDirty As Boolean = _cfg.DataBinder.IsDirty
        Dim pageIsCurrent As Boolean = True
        Static OldDirtyFlag As Boolean


        If pageIsDirty <> OldDirtyFlag Then

            'The page just got dirty or clean
            OldDirtyFlag = pageIsDirty

        End If

        ' Save is enabled only while the page is dirty and is made invisible otherwise. A freshly
        ' loaded, unedited screen shows no save button.
        If (pageIsDirty = True) AndAlso pageIsCurrent Then

            '//////////////////////////////////////////////////////////////////////////////////
            'The code between the "////////" blocks get customised from the ScreenSpec
            '//////////////////////////////////////////////////////////////////////////////////

            cMembers.MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

            '//////////////////////////////////////////////////////////////////////////////////
        Else
            '//////////////////////////////////////////////////////////////////////////////////
            'The code between the "////////" blocks get customised from the ScreenSpec
            '//////////////////////////////////////////////////////////////////////////////////

            cMembers.MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible

            '//////////////////////////////////////////////////////////////////////////////////
        End If

        ' When clean, the cancel button returns to its default caption. When dirty it reads
        ' Cancel, where the ampersand makes C its WinForms mnemonic, matching the Alt+C shortcut
        ' in KeyDown.
        If pageIsDirty = False Then
            '//////////////////////////////////////////////////////////////////////////////////
            'The code between the "////////" blocks get customised from the ScreenSpec
            '//////////////////////////////////////////////////////////////////////////////////

            cMembers.MainCancelButton.ResetCaption()

            '//////////////////////////////////////////////////////////////////////////////////
        Else
            '//////////////////////////////////////////////////////////////////////////////////
            'The code between the "////////" blocks get customised from the ScreenSpec
            '//////////////////////////////////////////////////////////////////////////////////

            cMembers.MainCancelButton.Caption = "&Cancel"

            '//////////////////////////////////////////////////////////////////////////////////
        End If

        ' Cancel stays enabled in the modal layer whether or not the page is dirty.
        cMembers.MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

    End Sub


    ''' <summary>
    ''' Builds a State from the current control values and record fields. Each argument is a boolean
    ''' condition that RefreshState uses to make controls read-only or invisible.
    ''' </summary>
    Protected Function GetState() As State
        Dim cMembers = _cfg.Fields

        ' Arguments are positional, so their order must match the State constructor. Each OrElse
        ' test of HasValue comes first, so SelectedDataRow is read only when a value is selected.
        ' The sixth argument works out true unless the type is Other and the green card answer is
        ' No. For example, Other with No gives false, while Other with Yes, or a non-Other type,
        ' gives true. The lookup flags ISNO, ISYES, ISOTHER and ISAMERICAN come from the selected
        ' row, not from the selected ID.
        Dim newState As New State(Not cMembers.TaxReturnID.HasValue,
                                  cMembers.TaxReturnID.HasValue,
                                  (Not cMembers.GreenCardYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not Helpers.GeneralHelpers.ExactMatch(cMembers.GreenCardYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISNO), True)),
                                  Not cMembers.NationalityCountry1IDComboBox.SelectedValue.HasValue,
                                  Not cMembers.NationalityCountry2IDComboBox.SelectedValue.HasValue,
                                  (Not cMembers.NationalityTypeIDComboBox.SelectedValue.HasValue OrElse Not Helpers.GeneralHelpers.ExactMatch(cMembers.NationalityTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(NationalityType.Fields.ISOTHER), True) OrElse (cMembers.NationalityTypeIDComboBox.SelectedValue.HasValue AndAlso Helpers.GeneralHelpers.ExactMatch(cMembers.NationalityTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(NationalityType.Fields.ISOTHER), True) AndAlso (Not cMembers.GreenCardYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not Helpers.GeneralHelpers.ExactMatch(cMembers.GreenCardYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISNO), True)))),
                                  Helpers.GeneralHelpers.ExactMatch(cMembers.IsProformaNationality, False),
                                  Helpers.GeneralHelpers.ExactMatch(cMembers.IsProformaNationality, True),
                                  (Not cMembers.LivedUSYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not Helpers.GeneralHelpers.ExactMatch(cMembers.LivedUSYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True)),
                                  (Not cMembers.NationalityTypeIDComboBox.SelectedValue.HasValue OrElse Helpers.GeneralHelpers.ExactMatch(cMembers.NationalityTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(NationalityType.Fields.ISAMERICAN), True)),
                                  (Not cMembers.NationalityTypeIDComboBox.SelectedValue.HasValue OrElse Not Helpers.GeneralHelpers.ExactMatch(cMembers.NationalityTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(NationalityType.Fields.ISOTHER), True)),
                                  (Helpers.GeneralHelpers.ExactMatch(cMembers.TaxReturnStatusID_IsFinal, True)),
                                  (Helpers.GeneralHelpers.ExactMatch(cMembers.VersionNo, 1)),
                                  (Not cMembers.VisaTypeIDComboBox.SelectedValue.HasValue OrElse Not Helpers.GeneralHelpers.ExactMatch(cMembers.VisaTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(VisaType.Fields.ISOTHER), True))
                                  )
        ' A new State object is returned on every call, so CurrentState never changes under a
        ' caller until RefreshState replaces it.
        Return newState

    End Function

    ''' <summary>
    ''' If something has changed that should impact the state of a control due to un-editable is dirty ... It goes in here!
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RefreshState()
        ' Recomputes the state and then, for every controlled field, resets, sets and applies its
        ' state permission in that order. Without the reset, a control made read-only by an
        ' earlier state would stay read-only after the condition cleared.
        Try
            ' The snapshot is taken before any permission is touched. Every condition below
            ' therefore reads one consistent set of values.
            Dim cMembers = _cfg.Fields

            'Set Current State
            _currentState = GetState()

            'Reset All States
            cMembers.MainSaveButton.ControlPermissions.ResetState()
            cMembers.ExpatriatedYNAnswerIDComboBox.ControlPermissions.ResetState()
            cMembers.GreenCardYNAnswerIDComboBox.ControlPermissions.ResetState()
            cMembers.LivedUSEndDateDatePicker.ControlPermissions.ResetState()
            cMembers.LivedUSStartDateDatePicker.ControlPermissions.ResetState()
            cMembers.LivedUSYNAnswerIDComboBox.ControlPermissions.ResetState()
            cMembers.NationalityCountry1IDComboBox.ControlPermissions.ResetState()
            cMembers.NationalityCountry2IDComboBox.ControlPermissions.ResetState()
            cMembers.NationalityCountry3IDComboBox.ControlPermissions.ResetState()
            cMembers.NationalityTypeIDComboBox.ControlPermissions.ResetState()
            cMembers.UserDependentYNAnswerIDComboBox.ControlPermissions.ResetState()
            cMembers.USIncomeYNAnswerIDComboBox.ControlPermissions.ResetState()
            cMembers.VisaTypeIDComboBox.ControlPermissions.ResetState()
            cMembers.VisaTypeTextTextBox.ControlPermissions.ResetState()
            cMembers.Main_ClearProformaInfoButton.ControlPermissions.ResetState()


            'Apply individual State     
            If _currentState.TaxReturnStatusID_IsFinal Then
                ' Several conditions may target one control, and any one being true makes it
                ' read-only. For example, the lived-in-US dates are locked when the answer is not
                ' Yes, when the return is final, or when the version number is 1.
                cMembers.ExpatriatedYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            End If
            If _currentState.VersionNoEquals1 Then
                cMembers.ExpatriatedYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            End If
            ' Proforma nationality data locks the green card answer, the type and all three
            ' countries. Only the clear-proforma button, shown in that case, can release it.
            If _currentState.IsProformaNationality Then
                cMembers.GreenCardYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            End If
            If _currentState.NationalityTypeID_IsNotOther Then
                cMembers.GreenCardYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            End If
            If _currentState.TaxReturnStatusID_IsFinal Then
                cMembers.GreenCardYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            End If
            If _currentState.LivedUSYNAnswerID_IsNotYes Then
                cMembers.LivedUSEndDateDatePicker.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            End If
            If _currentState.TaxReturnStatusID_IsFinal Then
                cMembers.LivedUSEndDateDatePicker.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            End If
            If _currentState.VersionNoEquals1 Then
                cMembers.LivedUSEndDateDatePicker.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            End If
            If _currentState.LivedUSYNAnswerID_IsNotYes Then
                cMembers.LivedUSStartDateDatePicker.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            End If
            If _currentState.TaxReturnStatusID_IsFinal Then
                cMembers.LivedUSStartDateDatePicker.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            End If
            If _currentState.VersionNoEquals1 Then
                cMembers.LivedUSStartDateDatePicker.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            End If
            ' The lived-in-US answer is locked by a combined American or green card condition. It
            ' is also locked when the return is final or the version number is 1.
            If _currentState.IsAmericanOrGCH Then
                cMembers.LivedUSYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            End If
            If _currentState.TaxReturnStatusID_IsFinal Then
                cMembers.LivedUSYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            End If
            If _currentState.VersionNoEquals1 Then
                cMembers.LivedUSYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            End If
            If _currentState.IsProformaNationality Then
                cMembers.NationalityCountry1IDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            End If
            If _currentState.NationalityTypeID_IsAmerican Then
                cMembers.NationalityCountry1IDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            End If
            If _currentState.TaxReturnStatusID_IsFinal Then
                cMembers.NationalityCountry1IDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            End If
            ' The country chain is mirrored in permissions: country 2 is read-only until country 1
            ' is chosen, and country 3 until country 2 is.
            If _currentState.HasNoNationalityCountry1ID Then
                cMembers.NationalityCountry2IDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            End If
            If _currentState.IsProformaNationality Then
                cMembers.NationalityCountry2IDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            End If
            If _currentState.TaxReturnStatusID_IsFinal Then
                cMembers.NationalityCountry2IDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            End If
            If _currentState.HasNoNationalityCountry2ID Then
                cMembers.NationalityCountry3IDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            End If
            If _currentState.IsProformaNationality Then
                cMembers.NationalityCountry3IDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            End If
            If _currentState.TaxReturnStatusID_IsFinal Then
                cMembers.NationalityCountry3IDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            End If
            If _currentState.IsProformaNationality Then
                cMembers.NationalityTypeIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            End If
            If _currentState.TaxReturnStatusID_IsFinal Then
                cMembers.NationalityTypeIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            End If
            If _currentState.TaxReturnStatusID_IsFinal Then
                cMembers.UserDependentYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            End If
            ' US income becomes editable only when the green card answer is exactly No. An empty
            ' answer also counts as not No and keeps it locked.
            If _currentState.GreenCardYNAnswerID_IsNotNo Then
                cMembers.USIncomeYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            End If
            If _currentState.TaxReturnStatusID_IsFinal Then
                cMembers.USIncomeYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            End If
            If _currentState.TaxReturnStatusID_IsFinal Then
                cMembers.VisaTypeIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            End If
            If _currentState.TaxReturnStatusID_IsFinal Then
                cMembers.VisaTypeTextTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            End If
            If _currentState.VisaTypeID_IsNotOther Then
                cMembers.VisaTypeTextTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            End If
            ' A final return also locks the save button in the state layer, on top of the
            ' dirty-based modal layer.
            If _currentState.TaxReturnStatusID_IsFinal Then
                cMembers.MainSaveButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            End If
            ' The clear-proforma button is hidden rather than made read-only when the nationality
            ' is not proforma.
            If _currentState.IsNotProformaNationality Then
                cMembers.Main_ClearProformaInfoButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
            End If


            'Apply State
            cMembers.ExpatriatedYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            ' Apply runs only after every condition has been set, so each control is updated once
            ' with its combined state.
            cMembers.GreenCardYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            cMembers.LivedUSEndDateDatePicker.ControlPermissions.ApplyPermissionType()
            cMembers.LivedUSStartDateDatePicker.ControlPermissions.ApplyPermissionType()
            cMembers.LivedUSYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            cMembers.NationalityCountry1IDComboBox.ControlPermissions.ApplyPermissionType()
            cMembers.NationalityCountry2IDComboBox.ControlPermissions.ApplyPermissionType()
            cMembers.NationalityCountry3IDComboBox.ControlPermissions.ApplyPermissionType()
            cMembers.NationalityTypeIDComboBox.ControlPermissions.ApplyPermissionType()
            cMembers.UserDependentYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            cMembers.USIncomeYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            cMembers.VisaTypeIDComboBox.ControlPermissions.ApplyPermissionType()
            cMembers.VisaTypeTextTextBox.ControlPermissions.ApplyPermissionType()
            cMembers.Main_ClearProformaInfoButton.ControlPermissions.ApplyPermissionType()
            ' The save button is reset first but applied last. No condition between those steps
            ' reads its permission, so this order has no effect on the result.
            cMembers.MainSaveButton.ControlPermissions.ApplyPermissionType()

        Catch ex As TELRAREL.Common.Structures.ScreenDataException
            ' Errors while reading row fields or applying permissions abort the screen the same
            ' way the change handlers do.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' A critical error here also covers state refreshes started from KeyDown or from the
            ' change handlers, since they share the abort flag.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Saves through the data binder and then closes, reloads or resets the screen according to the
    ''' configuration flags.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
        Dim SaveWasSuccessful As Boolean = True
        Dim cMembers = _cfg.Fields

        ' AndAlso short-circuits, so Main_PreSave runs only while save is Enabled. A PreSave
        ' returning False stops the save without an error.
        If cMembers.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled AndAlso _cfg.DataBinder.Main_PreSave() Then


            ' The combined permission already reflects the final-status lock from RefreshState, so
            ' a final return never reaches this save.
            Dim customSaveSuccessful = _cfg.DataBinder.Main_Save()

            If customSaveSuccessful And SaveWasSuccessful Then

                ' Close-on-save wins over reload. A DialogResult of OK closes a form shown with
                ' ShowDialog.
                If _cfg.IsCloseOnSave Then

                    _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK

                ElseIf Not _cfg.IsResetOnSave Then

                    ' Clearing IsInitialised makes the following Refresh rebuild the screen rather
                    ' than keep the current setup.
                    _cfg.IsInitialised = False

                    ' The TaxReturnID is copied into the spawn parameters so the reload opens the
                    ' saved record, including one that only received an ID during this save.
                    _cfg.SpawnParameters.TaxReturnID = cMembers.TaxReturnID

                    _cfg.Refresh()
                End If
            End If

            ' Reset-on-save reinitialises without carrying the record ID forward. If close-on-save
            ' is also set, this refresh still runs after DialogResult is set to OK.
            If customSaveSuccessful And SaveWasSuccessful AndAlso _cfg.IsResetOnSave Then
                _cfg.IsInitialised = False
                _cfg.Refresh()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Cancels without checking for unsaved changes. The caller sees a Cancel dialog result.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
        Dim cMembers = _cfg.Fields
        ' The result is set before Close so it is already in place when the dialog finishes
        ' closing.
        _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
        _cfg.DialogForm.Close()
    End Sub



End Class

End Namespace
