' Drives an editor screen that holds a yes/no answer about non-US dividends and a grid of dividend
' rows for one tax return. Each handler reads the fields through the shared configuration. It
' builds a State snapshot from them and sets permission types on controls, then tells the controls
' to apply those types. A change to the dirty flag switches modal permissions, so the add and edit
' dialogs are hidden or read-only while unsaved edits exist. Save runs the binder's pre-save, then
' CustomMethods.Main_PreSave, then the binder's save, and then either closes the dialog or
' refreshes. Handlers that catch exceptions flag the configuration to abort and report a critical
' error.
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Grids

Namespace TaxReturn_NonUSDividend.Editor
Public Class BusinessLogic

	''' <summary>
	''' Shared screen configuration that gives access to fields, data binder, dialog form, custom
	''' methods and the other logic.
	''' </summary>
	Private ReadOnly _cfg As Configuration
	''' <summary>
	''' Set only by RefreshState; RefreshState_Grid builds its own local snapshot and leaves this
	''' unchanged.
	''' </summary>
	Private _currentState As State

	Friend ReadOnly Property CurrentState As State
		Get
			Return _currentState
		End Get
	End Property

#Region "Initialisation"

	Public Sub New(config As Configuration)

		_cfg = config

	End Sub

#End Region

#Region "Main_AddTaxDividend_NonUSButton"

	''' <summary>
	''' Opens the dividend editor for the current tax return to add a row. The screen reloads only
	''' when it holds no unsaved edits, so a refresh cannot overwrite them.
	''' </summary>
	Public Sub MAIN_ADDTAXDIVIDEND_NONUSBUTTON_Click(sender As Object, e As EventArgs)

		With _cfg.Fields
			Dim result As RalnoRo.WinForms.Layout.Screens.ScreenResult = RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(TELRAREL.Main.Screens.TaxDividend_NonUS.Editor.Configuration), New TELRAREL.Main.Screens.TaxDividend_NonUS.Editor.SpawnParameters With {.TaxReturnID = _cfg.Fields.TaxReturnID})
			If _cfg.DataBinder.IsDirty = False Then
				' Cancel with HasRowVersionValidation False skips the refresh. Cancel with it
				' True, or any other result such as OK, triggers the refresh.
				If Not (result.Result = DialogResult.Cancel AndAlso Not result.HasRowVersionValidation) Then _cfg.Refresh()
			End If
		End With

	End Sub

#End Region

#Region "KeyDown"

	''' <summary>
	''' F12 and F11 only highlight the buttons. Alt+S and Alt+C run the click handlers, but only
	''' when the button's current permission is Enabled. F12 is tested before Alt+S, so the Alt
	''' branch is reached only for other keys.
	''' </summary>
	Public Sub KeyDown(e As KeyEventArgs)

		Try

			With _cfg
				If e.KeyCode = Keys.F7 Then
					_cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
				ElseIf e.KeyCode = Keys.F8 Then
					_cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
				ElseIf e.KeyCode = Keys.F12 Then
					_cfg.Fields.MainSaveButton.Highlight()
				ElseIf e.Alt = True And e.KeyCode = Keys.S Then
					If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
						.Fields.MainSaveButton.Select()
						.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
					End If
				ElseIf e.KeyCode = Keys.F11 Then
					_cfg.Fields.MainCancelButton.Highlight()
				ElseIf e.Alt = True And e.KeyCode = Keys.C Then
					If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
						.Fields.MainCancelButton.Select()
						.BusinessLogic.CancelButton_Click(Nothing, Nothing)
					End If
				End If
			End With

		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)
		Finally
			' Runs whether or not an exception occurred, so an abort flag set by any handler above
			' is reported here.
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try

	End Sub

#End Region
#Region "Grid_MainTab"

	''' <summary>
	''' Initialises the grid on first use and recomputes its visibility. Row data is reloaded only
	''' on the first load, when the grid is dirty, or when Grid_DATA is invalid.
	''' </summary>
	Public Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)

		If _cfg.Fields.Grid.IsInitialised = False Then _cfg.Fields.Grid.Initialise()

		_cfg.BusinessLogic.RefreshState_Grid()

		If _cfg.IsInitialised = False OrElse _cfg.Fields.Grid.IsDirty = True OrElse Grid_DATA.IsValid = False Then
			_cfg.DataBinder.Refresh_Grid()
			_cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
		End If

	End Sub

	Public Sub RefreshState_Grid()

		Try

			With _cfg.Fields
				Dim state As State = Me.GetState()

				' Clearing the old state first lets the grid become visible again once dividends
				' exist.
				.Grid.ControlPermissions.ResetState()

				If state.HasNoTaxDividend_NonUS Then
					.Grid.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible
				End If
			End With

		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try

	End Sub

	''' <summary>
	''' Handles only the edit button. A row without a TaxDividendID is ignored. Unlike the add
	''' handler, it refreshes without checking the binder's dirty flag.
	''' </summary>
	Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

		With _cfg.Fields
			Select Case buttonName
				Case "GRID_EDITTAXDIVIDEND_NONUSBUTTON"
					If row.Value(Fields.Grid_Columns.TaxDividendID) IsNot Nothing Then
						Dim result As RalnoRo.WinForms.Layout.Screens.ScreenResult = RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(TELRAREL.Main.Screens.TaxDividend_NonUS.Editor.Configuration), New TELRAREL.Main.Screens.TaxDividend_NonUS.Editor.SpawnParameters With {.TaxDividendID = row.Value(Fields.Grid_Columns.TaxDividendID)})
						If Not (result.Result = DialogResult.Cancel AndAlso Not result.HasRowVersionValidation) Then _cfg.Refresh()
					End If
			End Select
		End With

	End Sub

	Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)

		With _cfg.Fields
			' Double-click acts as the edit button when that button is Enabled. It also acts when
			' the button is ReadOnly, provided the button is neither a data action nor modal, so
			' read-only users can still open a row.
			If Fields.Grid_Columns.EditTaxDividend_NonUSButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled OrElse (Fields.Grid_Columns.EditTaxDividend_NonUSButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.ReadOnly AndAlso Fields.Grid_Columns.EditTaxDividend_NonUSButton.IsDataAction = False AndAlso Fields.Grid_Columns.EditTaxDividend_NonUSButton.ControlPermissions.IsModal = False) Then Grid_ButtonClick(sender, "GRID_EDITTAXDIVIDEND_NONUSBUTTON", row)
		End With

	End Sub

#End Region
#Region "ControlName_ValueChanged"

    Public Sub NonUSDividendYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields
                ' Marked dirty before the permission refresh so Main_RefreshControlPermissions
                ' sees the changed flag.
                _cfg.DataBinder.IsDirty = True

                ' ValueChanged leaves the combo box's own modal permission unchanged in that
                ' method, so the combo stays editable while dirty.
                Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ValueChanged)


                RefreshState()

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    ''' <summary>
    ''' Last dirty flag seen by Main_RefreshControlPermissions. It starts False, so a first call on
    ''' a clean binder skips the modal switch.
    ''' </summary>
    Private _isDirty As Boolean

    Public Sub Main_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)

        With _cfg.Fields
            Dim pt As Security.PermissionType
            Dim ptNotDirty As Security.PermissionType
            Dim improveWhenEmpty As Boolean = True

            Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
            ' Example: the first edit gives isDirty True against _isDirty False, so pt is ReadOnly
            ' and ptNotDirty is Invisible. The add button is then hidden and the grid's edit
            ' button becomes read-only. A clean binder later restores both to Enabled.
            If Not isDirty = _isDirty Then
                ' DirtyState has changed
                _isDirty = isDirty

                If isDirty Then
                    pt = Security.PermissionType.ReadOnly
                    ptNotDirty = Security.PermissionType.Invisible
                Else
                    pt = Security.PermissionType.Enabled
                    ptNotDirty = Security.PermissionType.Enabled
                End If

                If userInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.SelectedValueChanged Then
                    ' ModalPermissionType
                    .NonUSDividendYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = pt

                ElseIf userInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.ValueChanged Then

                ElseIf userInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.KeyPress Then
                    ' ModalPermissionType
                    .NonUSDividendYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = pt

                End If
                ' ModalPermissionType
                .Main_AddTaxDividend_NonUSButton.ControlPermissions.ModalPermissionType = ptNotDirty


                ' Grid.ModalPermissions

                Fields.Grid_Columns.EditTaxDividend_NonUSButton.ControlPermissions.ModalPermissionType = pt

            End If

            ' improveWhenEmpty is always True here, so Save is shown exactly when the binder is
            ' dirty.
            If (isDirty = True) AndAlso (improveWhenEmpty) Then

                .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
            Else

                .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Invisible
            End If

            If isDirty = False Then
                ' When clean, the caption goes back to its default. When dirty, "&Cancel" gives
                ' the Alt+C access key.
                .MainCancelButton.ResetCaption()
            Else
                .MainCancelButton.Caption = "&Cancel"
            End If

            Me._cfg.Fields.MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
            ' Applies the grid's permissions after the edit button's modal type may have changed.
            .Grid.ApplyPermissionType()
        End With

    End Sub

	Protected Function GetState() As State

		With _cfg.Fields
			' The argument order must match the State constructor. The arguments are: no tax
			' return, has a tax return, HasTaxDividend_NonUS matching False, IsNotValidNationality
			' matching True, answer not yes, and final status. The answer counts as not yes when
			' nothing is selected or the selected row's ISYES field does not match True.
			Return New State(
				(.TaxReturnID.HasValue = False),
				.TaxReturnID.HasValue,
				TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(.HasTaxDividend_NonUS, False),
				TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(.IsNotValidNationality, True),
				(.NonUSDividendYNAnswerIDComboBox.SelectedValue.HasValue = False OrElse Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(.NonUSDividendYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.YNAnswer.Fields.ISYES), True)),
				TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True))

		End With

	End Function

    Public Sub RefreshState()

        Try

            With _cfg.Fields

                ' Stored so CurrentState exposes the snapshot used for the last permission pass.
                Me._currentState = Me.GetState()

                ' Each reset clears earlier state rules, so a condition that no longer holds stops
                ' restricting the control.
                .MainSaveButton.ControlPermissions.ResetState()
                .NonUSDividendYNAnswerIDComboBox.ControlPermissions.ResetState()
                .Main_AddTaxDividend_NonUSButton.ControlPermissions.ResetState()

                ' The rules only restrict, and rules that target the same control set the same
                ' value, so their order does not matter. Example: an invalid nationality makes the
                ' combo box and Save read-only and hides the add button. An answer that is not yes
                ' only hides the add button.
                If _currentState.IsNotValidNationality Then
                    .NonUSDividendYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                End If

                If _currentState.TaxReturnStatusID_IsFinal Then
                    .NonUSDividendYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                End If

                If _currentState.IsNotValidNationality Then
                    .MainSaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                End If

                If _currentState.TaxReturnStatusID_IsFinal Then
                    .MainSaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                End If

                If _currentState.IsNotValidNationality Then
                    .Main_AddTaxDividend_NonUSButton.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible
                End If

                If _currentState.NonUSDividendYNAnswerID_IsNotYes Then
                    .Main_AddTaxDividend_NonUSButton.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible
                End If

                If _currentState.TaxReturnStatusID_IsFinal Then
                    .Main_AddTaxDividend_NonUSButton.ControlPermissions.StatePermissionType = Security.PermissionType.Invisible
                End If

                ' Applied only after every rule has run, so each control updates once with the
                ' combined result.
                .NonUSDividendYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .Main_AddTaxDividend_NonUSButton.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

#End Region

#Region "Save"

    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

        Dim runRest As Boolean = True

        With _cfg.Fields
            ' This guard covers both the button and the Alt+S shortcut.
            If .MainSaveButton.ControlPermissions.CurrentPermissionType <> Security.PermissionType.Enabled Then Return

            ' The binder's pre-save must pass before the custom pre-save runs.
            If _cfg.DataBinder.Main_PreSave() = True Then

                Try
                    ' The custom pre-save can veto the save and also sets IsCloseOnSave. An
                    ' exception there is logged, shown to the user, and stops the save.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)

                    If _cfg.CustomMethodResult.Success = False Then
                        If _cfg.CustomMethodResult.HasMessage Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                        Return
                    End If

                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex)
                    MessageBoxHelper.ShowOK(String.Format("{0} performing the pre save action:{1}{2}{3}", "An error occurred while", vbCrLf, vbCrLf, ex.Message), False)
                    Return
                End Try

                Dim status As Boolean

                status = _cfg.DataBinder.Main_Save()

                ' runRest is never changed, so the outcome depends only on whether the binder
                ' saved.
                If status And runRest Then
                    If _cfg.IsCloseOnSave Then
                        _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK
                    Else
                        If _cfg.IsResetOnSave = False Then
                            ' KEEP VISIBLE AND REFRESH
                            _cfg.IsInitialised = False
                            _cfg.SpawnParameters.TaxReturnID = .TaxReturnID
                            _cfg.Refresh()
                        End If
                    End If

                End If

                ' DO THIS HERE IN CASE THE SCREEN IS CURRENTLY MODAL; IF MODAL THEN THE REFRESH WILL NOT TAKE,
                ' AS THE SPAWND FORM IS IN THE WAY. ALTERNATIVELY, FOR MODAL SCREENS SET TO CLOSEONSAVE HERE
                If status And runRest Then
                    ' Reset-on-save refreshes here, after the close decision, whether or not
                    ' IsCloseOnSave is set.
                    If _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If
                End If

            End If
        End With

    End Sub


    Public Sub CancelButton_Click(sender As Object, e As EventArgs)

        With _cfg.Fields

            ' Closes the dialog with a Cancel result without checking the dirty flag or saving.
            _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.Cancel
            _cfg.DialogForm.Close()

        End With

    End Sub

#End Region

End Class
End Namespace
