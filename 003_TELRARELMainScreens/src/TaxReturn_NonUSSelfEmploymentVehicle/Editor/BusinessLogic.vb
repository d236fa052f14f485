' Drives the non-US self-employment vehicle list screen. It opens the vehicle editor dialog to add
' or edit a vehicle, refreshes the grid when the main tab filter changes, and enables or disables
' the add and edit buttons from a three-flag State built from screen fields. Every handler reaches
' fields, data binder and screen flags through the shared Configuration. Grid refresh is skipped
' while Configuration is rebuilding tab filters or while a filter change is still tallied. Several
' handlers record exceptions on the Configuration as abort-and-close and then report a critical
' screen error.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports Telerik.WinControls
Imports TELRAREL.Common

Namespace TaxReturn_NonUSSelfEmploymentVehicle.Editor
	''' <summary>
	''' Configuration.Initialise creates one instance only when it is missing. Apart from the config
	''' link, its only state is the last State stored by RefreshState.
	''' </summary>
	Public Class BusinessLogic

		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' Opens the vehicle editor for a new record, passing the current tax return and the
		''' self-employment ID chosen in the filter combo. The screen is refreshed when the dialog
		''' was not cancelled, or when it reported a row version validation, because in either case
		''' the stored rows may have changed.
		''' </summary>
		Public Sub MAIN_ADDTAXSELFEMPLOYMENTVEHICLE_NONUSBUTTON_Click(sender As Object, e As EventArgs)
			Dim screenFields = _cfg.Fields
			Dim result = App.MainForm.OpenDialog(
				GetType(Screens.TaxSelfEmploymentVehicle_NonUS.Editor.Configuration),
				New Screens.TaxSelfEmploymentVehicle_NonUS.Editor.SpawnParameters _
				 With {
				.TaxReturnID = _cfg.Fields.TaxReturnID,
				.TaxSelfEmploymentID = _cfg.Fields.Main_TaxSelfEmploymentIDFilterComboBox.SelectedValue}
				)
			If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
				_cfg.Refresh()
			End If
		End Sub

		''' <summary>
		''' F11 only highlights the cancel button. Alt+C runs the same cancel path as a click, but
		''' only when the button's current permission is Enabled, so the shortcut does nothing while
		''' the button is disabled or read-only.
		''' </summary>
		Public Sub KeyDown(e As KeyEventArgs)
			Try
				With _cfg
					If e.KeyCode = Keys.F11 Then
						_cfg.Fields.MainCancelButton.Highlight()
					ElseIf e.Alt And e.KeyCode = Keys.C Then
						If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
							_cfg.Fields.MainCancelButton.Select()
							_cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
						End If
					End If
				End With
			Catch dex As Structures.ScreenDataException
				_cfg.SetAbortAndClose(dex, dex.Message, dex.ParameterText, dex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				' The abort flag lives on the Configuration, so this also reports a critical error
				' if the flag was already set before this handler ran.
				If _cfg.IsAbortAndClose Then
					My.Forms.MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		''' <summary>
		''' Does nothing while Configuration.Refresh is rebuilding tab filters or while a
		''' filter-change tally is open. With valid filters, the grid is initialised on first use
		''' and its permissions are reapplied. Data is then reloaded only when the screen is not yet
		''' initialised, the grid is dirty or the cached grid data is no longer valid. With invalid
		''' filters, the grid is emptied and disabled through its dependency permission.
		''' </summary>
		Public Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)
			If Not _cfg.IsScreenTabFilterRefreshInProgress AndAlso Not _cfg.TabFilterEventTally.HasEvents Then
				If _cfg.DataBinder.MainTabFilters_IsValid() Then
					If Not _cfg.Fields.Grid.IsInitialised Then
						_cfg.Fields.Grid.Initialise()
					End If
					_cfg.BusinessLogic.RefreshState_Grid()
					If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
						_cfg.DataBinder.Refresh_Grid()
						_cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
					End If
				Else
					_cfg.Fields.Grid.Clear()
					_cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
				End If
			End If
		End Sub

		''' <summary>
		''' Rebuilds the grid's permission state from scratch. ResetState clears earlier state flags
		''' first, so a condition that no longer holds stops disabling the grid or the edit button.
		''' Having no vehicles disables the whole grid, while either an invalid nationality or a
		''' final return disables the edit column button.
		''' </summary>
		Public Sub RefreshState_Grid()
			Try
				With _cfg.Fields
					Dim state = GetState()
					.Grid.ControlPermissions.ResetState()
					Fields.Grid_Columns.EditTaxSelfEmploymentVehicle_NonUSButton.ControlPermissions.ResetState()

					If state.HasNoTaxSelfEmploymentVehicle_NonUS Then
						.Grid.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
					End If

					If state.IsNotValidNationality Then
						Fields.Grid_Columns.EditTaxSelfEmploymentVehicle_NonUSButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
					End If

					If state.TaxReturnStatusID_IsFinal Then
						Fields.Grid_Columns.EditTaxSelfEmploymentVehicle_NonUSButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
					End If

					Fields.Grid_Columns.EditTaxSelfEmploymentVehicle_NonUSButton.ControlPermissions.ApplyPermissionType()
				End With
			Catch dex As Structures.ScreenDataException
				_cfg.SetAbortAndClose(dex, dex.Message, dex.ParameterText, dex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then
					My.Forms.MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		''' <summary>
		''' Only the edit button name is handled, and rows without a vehicle ID are ignored. The
		''' dialog receives just the vehicle ID, whereas the add path passes the tax return and
		''' self-employment IDs.
		''' </summary>
		Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
			Dim screenFields = _cfg.Fields
			Select Case buttonName
				Case "GRID_EDITTAXSELFEMPLOYMENTVEHICLE_NONUSBUTTON"
					If row(Fields.Grid_Columns.TaxSelfEmploymentVehicleID) IsNot Nothing Then
						Dim result = App.MainForm.OpenDialog(
							GetType(Screens.TaxSelfEmploymentVehicle_NonUS.Editor.Configuration),
							New Screens.TaxSelfEmploymentVehicle_NonUS.Editor.SpawnParameters _
							 With {
							.TaxSelfEmploymentVehicleID = row(Fields.Grid_Columns.TaxSelfEmploymentVehicleID)}
							)
						If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
							_cfg.Refresh()
						End If
					End If
			End Select
		End Sub

		''' <summary>
		''' Mirrors the edit button's permission: the editor opens when the button is Enabled, or
		''' when it is ReadOnly but neither a data action nor modal.
		''' </summary>
		Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
			Dim screenFields = _cfg.Fields
			If Fields.Grid_Columns.EditTaxSelfEmploymentVehicle_NonUSButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled OrElse
			(Fields.Grid_Columns.EditTaxSelfEmploymentVehicle_NonUSButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly AndAlso
			Not Fields.Grid_Columns.EditTaxSelfEmploymentVehicle_NonUSButton.IsDataAction AndAlso
			Not Fields.Grid_Columns.EditTaxSelfEmploymentVehicle_NonUSButton.ControlPermissions.IsModal) Then
				Grid_ButtonClick(sender, "GRID_EDITTAXSELFEMPLOYMENTVEHICLE_NONUSBUTTON", row)
			End If
		End Sub

		''' <summary>
		''' Dropping the cached grid data makes the following refresh reload rows for the newly
		''' chosen self-employment ID. The tally goes back to its earlier count before
		''' RefreshGrids_MainTab runs, so this change does not block its own refresh.
		''' </summary>
		Public Sub Main_TaxSelfEmploymentIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				Dim screenFields = _cfg.Fields
				_cfg.TabFilterEventTally.Increment()
				Grid_DATA.CacheItem = Nothing
				_cfg.TabFilterEventTally.Decrement()
				_cfg.BusinessLogic.RefreshGrids_MainTab(sender, e)
			Catch dex As Structures.ScreenDataException
				_cfg.SetAbortAndClose(dex, dex.Message, dex.ParameterText, dex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then
					My.Forms.MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		''' <summary>
		''' Each flag is True only on an exact match. For example, HasTaxSelfEmploymentVehicle_NonUS
		''' equal to False gives a State with HasNoTaxSelfEmploymentVehicle_NonUS True.
		''' </summary>
		Protected Function GetState() As State
			With _cfg.Fields
				Return New State(Helpers.GeneralHelpers.ExactMatch(.HasTaxSelfEmploymentVehicle_NonUS, False),
				Helpers.GeneralHelpers.ExactMatch(.IsNotValidNationality, True),
				Helpers.GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True)
				)
			End With
		End Function

		''' <summary>
		''' Stays at the structure default, with all three flags False, until RefreshState has run
		''' outside a tab filter rebuild.
		''' </summary>
		Private _currentState As State
		Friend ReadOnly Property CurrentState As State
			Get
				Return _currentState
			End Get
		End Property

		''' <summary>
		''' Returns early during a tab filter rebuild and keeps the previous CurrentState. Otherwise
		''' it stores a fresh State and disables the add button when nationality is invalid or the
		''' return is final. Having no vehicles does not disable adding.
		''' </summary>
		Public Sub RefreshState()
			Try
				If _cfg.IsScreenTabFilterRefreshInProgress Then
					Exit Sub
				End If
				With _cfg.Fields
					_currentState = GetState()

					.Main_AddTaxSelfEmploymentVehicle_NonUSButton.ControlPermissions.ResetState()

					If _currentState.IsNotValidNationality Then
						.Main_AddTaxSelfEmploymentVehicle_NonUSButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
					End If

					If _currentState.TaxReturnStatusID_IsFinal Then
						.Main_AddTaxSelfEmploymentVehicle_NonUSButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
					End If

					.Main_AddTaxSelfEmploymentVehicle_NonUSButton.ControlPermissions.ApplyPermissionType()

				End With
			Catch dex As Structures.ScreenDataException
				_cfg.SetAbortAndClose(dex, dex.Message, dex.ParameterText, dex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then
					My.Forms.MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		''' <summary>
		''' DialogResult is set before Close so that whatever opened this dialog receives Cancel.
		''' </summary>
		Public Sub CancelButton_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				_cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
				_cfg.DialogForm.Close()
			End With
		End Sub

		''' <summary>
		''' Only the Configuration is kept here. Collaborators are looked up through it on each
		''' call, so they may be created after this object.
		''' </summary>
		Public Sub New(config As Configuration)
			_cfg = config
		End Sub
	End Class

	''' <summary>
	''' Immutable snapshot of the conditions behind button and grid permissions. RefreshState_Grid
	''' reads all three flags, while RefreshState reads only the last two.
	''' </summary>
	Public Structure State
		Public ReadOnly Property HasNoTaxSelfEmploymentVehicle_NonUS As Boolean
		Public ReadOnly Property IsNotValidNationality As Boolean
		Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
		Public Sub New(HasNoTaxSelfEmploymentVehicle_NonUS As Boolean, IsNotValidNationality As Boolean, TaxReturnStatusID_IsFinal As Boolean)
			_HasNoTaxSelfEmploymentVehicle_NonUS = HasNoTaxSelfEmploymentVehicle_NonUS
			_IsNotValidNationality = IsNotValidNationality
			_TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
		End Sub
	End Structure
End Namespace
