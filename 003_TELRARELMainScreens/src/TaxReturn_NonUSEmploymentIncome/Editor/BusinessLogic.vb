' Drives the Non-US employment income screen's user actions: it adds and edits tax employment rows
' through the tax employment editor dialog, filters the grid by employer, handles shortcut keys
' and cancels the dialog. Every handler works through the Configuration given to the constructor,
' reading controls via its Fields and asking it to refresh or abort. GetState turns three field
' flags into a State. RefreshState uses that State to gate the add button, and RefreshState_Grid
' uses it to gate the grid and its edit column. KeyDown, the filter handler and both state
' refreshers send exceptions to SetAbortAndClose, then report a critical error once the abort flag
' is set.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports TELRAREL.Common

Namespace TaxReturn_NonUSEmploymentIncome.Editor
Public Class BusinessLogic
	Private ReadOnly _cfg As Configuration
#Region " State Logic "
	''' <summary>
	''' Holds the State from the latest RefreshState; until then it is the default structure with
	''' every flag False.
	''' </summary>
	Private _currentState As State
	Friend ReadOnly Property CurrentState As State
		Get
			Return _currentState
		End Get
	End Property
#End Region
	Sub New(config As Configuration)
		_cfg = config
	End Sub

#Region " Edit Screens "
	''' <summary>
	''' Opens the editor with the employer selected in the filter combo and this return's ID. The
	''' screen reloads unless the dialog was cancelled, and it also reloads on cancel when the
	''' result carries a row version check.
	''' </summary>
	Sub [MAIN_ADDTAXEMPLOYMENTBUTTON_Click](sender As Object, e As EventArgs)
		With _cfg.Fields
			Dim result As RalnoRo.WinForms.Layout.Screens.ScreenResult
			result = App.MainForm.OpenDialog(GetType(TaxEmployment.Editor.Configuration), New TaxEmployment.Editor.SpawnParameters With {
				.TaxEmployerID = _cfg.Fields.Main_TaxEmployerIDFilterComboBox.SelectedValue,
				 .TaxReturnID = _cfg.Fields.TaxReturnID
			})
			If (result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation = True) Then
				_cfg.Refresh()
			End If
		End With
	End Sub

#End Region

#Region " KeyDown event "
	''' <summary>
	''' F11 only highlights the cancel button. Alt+C runs the same cancel handler as a click, but
	''' only when that button's current permission is Edit. All other keys are ignored.
	''' </summary>
	Sub KeyDown(e As KeyEventArgs)
		Try
			With _cfg
				Select Case e.KeyCode
					Case Keys.F11
						_cfg.Fields.MainCancelButton.Highlight()
						Exit Sub

					Case Keys.C
						If e.Alt = True Then
							If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit Then
								.Fields.MainCancelButton.Select()
								.BusinessLogic.CancelButton_Click(Nothing, Nothing)
							End If
							Exit Sub
						End If

				End Select
			End With
		Catch ex As Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose = True Then
				Main.MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub

#End Region

#Region " Refresh Grids "
	''' <summary>
	''' Exits while tab filters are rebuilding or a filter change is still counted, so refreshes
	''' triggered mid-update are skipped. With valid filters it initialises the grid once, reapplies
	''' grid permissions and reloads rows only on first load, when the grid is dirty or its cached
	''' data is invalid. Otherwise it clears the grid and denies access to it.
	''' </summary>
	Sub RefreshGrids_MainTab(sender As Object, e As System.EventArgs)

		If (_cfg.IsScreenTabFilterRefreshInProgress = True) Then Exit Sub
		If (_cfg.TabFilterEventTally.HasEvents = True) Then Exit Sub

		If _cfg.DataBinder.MainTabFilters_IsValid = True Then

			If _cfg.Fields.Grid.IsInitialised = False Then
				_cfg.Fields.Grid.Initialise()
			End If

			'Refresh State
			_cfg.BusinessLogic.RefreshState_Grid()

			If _cfg.IsInitialised = False OrElse _cfg.Fields.Grid.IsDirty = True OrElse Grid_DATA.IsValid = False Then
				_cfg.DataBinder.Refresh_Grid()
				_cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Edit
			End If

		Else
			_cfg.Fields.Grid.Clear()
			_cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = Security.PermissionType.AccessDenied
		End If

	End Sub

	''' <summary>
	''' Resets the grid and its edit column, then denies the grid when there is no tax employment.
	''' It denies the edit column when nationality is not valid or the return is final.
	''' </summary>
	Sub RefreshState_Grid()
		Try
			With _cfg.Fields
				Dim gridState As State = GetState()

				'Reset Screen State
				.Grid.ControlPermissions.ResetState()

				'Grid Columns
				Fields.Grid_Columns.EditTaxEmploymentButton.ControlPermissions.ResetState()

				If gridState.HasNoTaxEmployment Then _
				.Grid.ControlPermissions.StatePermissionType = Security.PermissionType.AccessDenied


				If gridState.IsNotValidNationality Then _
				Fields.Grid_Columns.EditTaxEmploymentButton.ControlPermissions.StatePermissionType = Security.PermissionType.AccessDenied


				If gridState.TaxReturnStatusID_IsFinal Then _
				Fields.Grid_Columns.EditTaxEmploymentButton.ControlPermissions.StatePermissionType = Security.PermissionType.AccessDenied

				'Grid Columns
				Fields.Grid_Columns.EditTaxEmploymentButton.ControlPermissions.ApplyPermissionType()

			End With
		Catch ex As Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose = True Then
				Main.MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub
#End Region

#Region " Grid Button Click "
	''' <summary>
	''' Rows without a TaxEmploymentID and any other button name do nothing; the reload rule matches
	''' the add button.
	''' </summary>
	Sub Grid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)
		With _cfg.Fields
			Select Case buttonName

				Case "GRID_EDITTAXEMPLOYMENTBUTTON"

					If row.Value(Fields.Grid_Columns.TaxEmploymentID) IsNot Nothing Then
						Dim result As RalnoRo.WinForms.Layout.Screens.ScreenResult
						result = App.MainForm.OpenDialog(GetType(TaxEmployment.Editor.Configuration), New TaxEmployment.Editor.SpawnParameters With {
						 .[TaxEmploymentID] = row.Value(Fields.Grid_Columns.TaxEmploymentID)
						})
						If (result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation = True) Then
							_cfg.Refresh()
						End If
					End If

			End Select
		End With
	End Sub

	''' <summary>
	''' A double click acts as an edit click when the button has Edit permission, or View permission
	''' on a non-modal button with no data action.
	''' </summary>
	Friend Sub Grid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
		With _cfg.Fields
			If (Fields.Grid_Columns.EditTaxEmploymentButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Edit _
			OrElse (Fields.Grid_Columns.EditTaxEmploymentButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.View _
			AndAlso Fields.Grid_Columns.EditTaxEmploymentButton.IsDataAction = False _
			AndAlso Fields.Grid_Columns.EditTaxEmploymentButton.ControlPermissions.IsModal = False)) Then

				Grid_ButtonClick(sender, "GRID_EDITTAXEMPLOYMENTBUTTON", row)

			End If
		End With
	End Sub

#End Region

#Region " OnChange - TaxEmployerID Filter ComboBox "
	''' <summary>
	''' The tally is raised around the cache reset so refreshes fired meanwhile exit early. It is
	''' lowered before the explicit refresh, which its own tally check would otherwise skip.
	''' </summary>
	Sub [Main_TaxEmployerIDFilterComboBox_SelectedValueChanged](sender As Object, e As EventArgs)
		Try
			With _cfg.Fields

				_cfg.TabFilterEventTally.Increment()
				Grid_DATA.CacheItem = Nothing
				_cfg.TabFilterEventTally.Decrement()

			End With
			_cfg.BusinessLogic.RefreshGrids_MainTab(sender, e)

		Catch ex As Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose = True Then
				Main.MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub
#End Region

#Region " States "

	''' <summary>
	''' Each flag is ExactMatch of a field against a fixed value, e.g. HasTaxEmployment against
	''' False gives HasNoTaxEmployment.
	''' </summary>
	Protected Function GetState() As State
		With _cfg.Fields
			Return New State(
			 HasNoTaxEmployment:=Helpers.GeneralHelpers.ExactMatch(.HasTaxEmployment, False),
			 IsNotValidNationality:=Helpers.GeneralHelpers.ExactMatch(.IsNotValidNationality, True),
			 TaxReturnStatusID_IsFinal:=Helpers.GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True)
			)
		End With
	End Function

	''' <summary>
	''' The add button is reset, denied for invalid nationality or a final return, then applied;
	''' nothing happens during a tab filter rebuild.
	''' </summary>
	Sub RefreshState()
		Try
			If _cfg.IsScreenTabFilterRefreshInProgress = True Then Exit Sub
			With _cfg.Fields

				'Set Current State   
				_currentState = GetState()

				'Reset Screen State
				.Main_AddTaxEmploymentButton.ControlPermissions.ResetState()

				If _currentState.IsNotValidNationality Then _
					.Main_AddTaxEmploymentButton.ControlPermissions.StatePermissionType = Security.PermissionType.AccessDenied

				If _currentState.TaxReturnStatusID_IsFinal Then _
					.Main_AddTaxEmploymentButton.ControlPermissions.StatePermissionType = Security.PermissionType.AccessDenied

				'Command Line
				.Main_AddTaxEmploymentButton.ControlPermissions.ApplyPermissionType()

			End With
		Catch ex As Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose = True Then
				Main.MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

#End Region

#Region " Cancel Button Click "
	Sub CancelButton_Click(sender As Object, e As EventArgs)
		With _cfg.Fields
			_cfg.DialogForm.DialogResult = DialogResult.Cancel
			_cfg.DialogForm.Close()
		End With
	End Sub
#End Region

End Class
End Namespace
