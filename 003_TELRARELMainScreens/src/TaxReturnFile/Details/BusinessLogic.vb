#Region " Imports "

Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.Constants

#End Region

Namespace TaxReturnFile.Details

	Public Class BusinessLogic

		Private ReadOnly _cfg As Configuration
		Private _currentState As State

		Friend ReadOnly Property CurrentState As State
			Get
				Return _currentState
			End Get
		End Property

		Public Sub New(ByVal config As Configuration)
			_cfg = config
		End Sub

#Region " Form Specific Custom Methods "

		''' <summary>
		''' Click Event for Download All Button control
		''' </summary>
		''' <param name="sender"></param>
		''' <param name="e"></param>
		Public Sub DownloadAllButton_Click(ByVal sender As Object, ByVal e As EventArgs)

			Dim fields As Fields = _cfg.Fields

			Try

				' The result is kept on _cfg, and its message is shown even on success. Exceptions
				' are logged and swallowed, not escalated.
				_cfg.CustomMethodResult = _cfg.CustomMethods.DownloadAllButton_Click(sender, e)
				'do not remove this!
				If _cfg.CustomMethodResult.HasMessage Then
					RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
				End If
			Catch ex As Exception
				MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturnFile\TaxReturnFile.Details\BusinessLogic.vb", "DownloadAllButton_Click")
			End Try

		End Sub
		''' <summary>
		''' KeyDown Event for form and Controls
		''' </summary>
		''' <remarks>This is for Number 2 keyboard handling</remarks>
		Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

			Try

				With _cfg

					If e.KeyCode = Keys.F7 Then '-- F7 shift focus to next control within a tab

						_cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

					ElseIf e.KeyCode = Keys.F8 Then '-- F8 shift focus to previous control within a tab

						_cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

					ElseIf e.KeyCode = Keys.F12 Then '-- F12 this is a save command

						If .Fields.Tabs.SelectedTab = "Main" Then

							_cfg.Fields.MainSaveButton.Select()

						End If

					ElseIf e.Alt = True And e.KeyCode = Keys.S Then '-- alt-S this is also a save command

						' Alt shortcuts invoke the handler directly, so they check Write here.
						' CancelButton_Click has no check of its own, so this is the only guard
						' for Alt-C.
						If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Write AndAlso .Fields.Tabs.SelectedTab = "Main" Then

							' Selecting first moves focus off the control being edited before the
							' save runs. F12 only selects the button and does not save.
							.Fields.MainSaveButton.Select()
							.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)

						End If

					ElseIf e.KeyCode = Keys.F11 Then '-- F11 this is a cancel command

						If .Fields.Tabs.SelectedTab = "Main" Then

							_cfg.Fields.MainCancelButton.Select()

						End If

					ElseIf e.Alt = True And e.KeyCode = Keys.C Then '-- alt-C this is a cancel command

						If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Write AndAlso .Fields.Tabs.SelectedTab = "Main" Then

							.Fields.MainCancelButton.Select()
							.BusinessLogic.CancelButton_Click(Nothing, Nothing)

						End If

					End If

				End With

			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				' Any failure caught above ends with one critical-error call that closes the
				' screen.
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try

		End Sub

		''' <summary>
		''' RefreshGrids Event for Main Tab
		''' </summary>
		''' <param name="sender"></param>
		''' <param name="e"></param>
		''' <remarks>This Sub calls the control state Sub that determines which Permission the controls will take on depending on the current state then calls the refresh routine
		''' Only Call this once to avoid unnecessary refresh of grids and only then if something has changed that necessitates a refresh of one or more grids
		'''    </remarks>
		Public Sub RefreshGrids_MainTab(ByVal sender As Object, ByVal e As EventArgs)

			' The grid is initialised once, before its permissions are reset.
			If Not _cfg.Fields.TaxReturnFileGrid.IsInitialised Then
				_cfg.Fields.TaxReturnFileGrid.Initialise()
			End If
			_cfg.BusinessLogic.RefreshState_TaxReturnFileGrid()

			' Data reloads only on first load, after grid edits, or when the grid's data is not
			' valid. Otherwise the current rows are kept.
			If Not _cfg.IsInitialised OrElse _cfg.Fields.TaxReturnFileGrid.IsDirty OrElse Not TaxReturnFileGrid_DATA.IsValid Then

				_cfg.DataBinder.Refresh_TaxReturnFileGrid()

				_cfg.Fields.TaxReturnFileGrid.ControlPermissions.DependencyPermissionType = PermissionType.Write

			End If

		End Sub

		Public Sub RefreshState_TaxReturnFileGrid()

			Try

				Dim fields As Fields = _cfg.Fields
				Dim state As State = GetState()

				' Reset first so that a state from an earlier refresh, such as final, does not
				' carry over.
				fields.TaxReturnFileGrid.ControlPermissions.ResetState()
				Fields.TaxReturnFileGrid_Columns.DeleteButton.ControlPermissions.ResetState()

				' A final return makes the grid read-only and removes the delete button entirely.
				If state.TaxReturnStatusID_IsFinal Then
					fields.TaxReturnFileGrid.ControlPermissions.StatePermissionType = PermissionType.Read
				End If

				If state.TaxReturnStatusID_IsFinal Then
					Fields.TaxReturnFileGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = PermissionType.None
				End If
				' Only the delete column is applied here. The grid itself is applied in
				' Main_RefreshControlPermissions.
				Fields.TaxReturnFileGrid_Columns.DeleteButton.ControlPermissions.ApplyPermissionType()

			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try

		End Sub

		Public Sub TaxReturnFileGrid_GridChanged(ByVal sender As Object, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)

			If row IsNot Nothing Then
				' ISVALID is written before permissions refresh, because TaxReturnFileGrid_IsValid
				' reads this column.
				row.Value(Fields.TaxReturnFileGrid_Columns.COLUMN_ISVALID) = TaxReturnFileGrid_RowIsValid(row)
			End If
			Main_RefreshControlPermissions(UserInteractionType.Grid, _cfg.Fields.TaxReturnFileGrid.Name)

		End Sub

		''' <summary>
		''' click event on the grid for the control buttons
		''' </summary>
		Public Sub TaxReturnFileGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)

			Dim fields As Fields = _cfg.Fields

			Select Case buttonName
				Case "TAXRETURNFILEGRID_EXTOPENFILEBUTTON"

					'MODIFY: -- GRIDBUTTON CUSTOM CODE

					MainFormHelpers.ViewItem(row.Value(Fields.TaxReturnFileGrid_Columns.FileRefID))

					'END: GRIDBUTTON CUSTOM CODE

				Case "TAXRETURNFILEGRID_DELETEBUTTON"

					' A loaded row (not added) with no TaxReturnFileID is refused. Only Nothing is
					' caught here; a DBNull ID falls through and the row is removed outright.
					If Not fields.TaxReturnFileGrid.CurrentRow.IsAdded AndAlso fields.TaxReturnFileGrid.CurrentRow.Value(Fields.TaxReturnFileGrid_Columns.TaxReturnFileID) Is Nothing Then
						RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
						Exit Select
					End If

					' Unsaved rows are removed at once. Saved rows only toggle the delete flag, so
					' a second click undoes it and nothing is deleted until Save.
					If fields.TaxReturnFileGrid.CurrentRow.Value(Fields.TaxReturnFileGrid_Columns.TaxReturnFileID) Is Nothing OrElse fields.TaxReturnFileGrid.CurrentRow.Value(Fields.TaxReturnFileGrid_Columns.TaxReturnFileID) Is System.DBNull.Value Then
						'if the row is unsaved, delete it
						fields.TaxReturnFileGrid.DeleteCurrentRow()
					Else
						'if the row is saved, toggle the delete flag
						fields.TaxReturnFileGrid.CurrentRow.Value(Fields.TaxReturnFileGrid_Columns.COLUMN_ISDELETED) = Not fields.TaxReturnFileGrid.CurrentRow.Value(Fields.TaxReturnFileGrid_Columns.COLUMN_ISDELETED)
					End If

					fields.TaxReturnFileGrid.RepaintCurrentRow()
					' IsDirty must be set before GridChanged, because
					' Main_RefreshControlPermissions reads it to decide the modal state.
					fields.TaxReturnFileGrid.IsDirty = True

					TaxReturnFileGrid_GridChanged(fields.TaxReturnFileGrid, fields.TaxReturnFileGrid.CurrentRow)

			End Select

		End Sub

		''' <summary>
		''' RowClick event for Grid control
		''' </summary>
		''' <remarks>
		'''    </remarks>
		Friend Sub TaxReturnFileGrid_RowClick(ByVal sender As Object, ByVal column As RalnoRo.WinForms.Controls.Grids.GridColumn, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)

			Dim fields As Fields = _cfg.Fields

			If column.Equals(Fields.TaxReturnFileGrid_Columns.COLUMN_ERRORBUTTON) AndAlso row.Value(Fields.TaxReturnFileGrid_Columns.COLUMN_ERRORFLAG) Then
				If row.Value(Fields.TaxReturnFileGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
					RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(row.Value(Fields.TaxReturnFileGrid_Columns.COLUMN_ERRORTEXT))
				Else
					RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK("The error message could not be retrieved")
				End If
			End If

		End Sub

		''' <summary>
		''' RowDoubleClick event for Grid control
		''' </summary>
		''' <remarks>
		'''    </remarks>
		Friend Sub TaxReturnFileGrid_RowDoubleClick(ByVal sender As Object, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)

			Dim fields As Fields = _cfg.Fields

			' A double-click follows the same rule as the open button: allowed on Write, or on
			' Read when the button is neither a data action nor modal.
			If Fields.TaxReturnFileGrid_Columns.ExtOpenFileButton.ControlPermissions.CurrentPermissionType = PermissionType.Write _
				OrElse (Fields.TaxReturnFileGrid_Columns.ExtOpenFileButton.ControlPermissions.CurrentPermissionType = PermissionType.Read AndAlso Not Fields.TaxReturnFileGrid_Columns.ExtOpenFileButton.IsDataAction AndAlso Not Fields.TaxReturnFileGrid_Columns.ExtOpenFileButton.ControlPermissions.IsModal) Then
				TaxReturnFileGrid_ButtonClick(sender, "TAXRETURNFILEGRID_EXTOPENFILEBUTTON", row)
			End If

		End Sub

		''' <summary>
		''' DragDrop event for FileListBox control
		''' </summary>
		''' <returns></returns>
		Public Sub FileListBox_DragDrop(ByVal sender As Object, ByVal e As EventArgs)

			Try
				Dim fields As Fields = _cfg.Fields

				' Any drop marks the screen dirty, and Select locks the grid until save or cancel.
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(UserInteractionType.Select)

			Catch ex As Common.Structures.ScreenDataException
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
		''' EnterOrSelectedValueChanged event for FileSubTypeIDComboBox control
		''' </summary>
		''' <returns></returns>
		Public Sub FileSubTypeIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

			Try
				Dim fields As Fields = _cfg.Fields

				' A subtype change dirties the screen the same way as a drop.
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(UserInteractionType.Select)

			Catch ex As Common.Structures.ScreenDataException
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
		''' RefreshControlPermissions event for this Screen
		''' </summary>
		''' <remarks>This Sub is called by the control's Value_Changed Event
		'''    </remarks>
		Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

			' Static keeps its value between calls on this instance and starts as False. The block
			' below runs only when the modal state flips, so on a clean screen the first call
			' leaves menus and windows as they are.
			Static currentModalState As Boolean

			Dim fields As Fields = _cfg.Fields
			Dim isNewModalState As Boolean = _cfg.DataBinder.IsDirty

			'Additional Modal criteria
			If _cfg.Fields.TaxReturnFileGrid.IsDirty Then
				isNewModalState = True
			End If

			Dim isValid As Boolean = True
			If Not TaxReturnFileGrid_IsValid() Then

				isValid = False

			End If

			' If there is no change in the previous state then skip running potentially expensive code again
			If isNewModalState <> currentModalState Then

				currentModalState = isNewModalState
				RalnoRo.WinForms.Base.App.MainForm.IsModal = isNewModalState

				Dim modal As PermissionType
				Dim nonModal As PermissionType

				' While there are unsaved edits, menus and other windows drop to Read and Download
				' All to None. Once clean, everything goes back to Write.
				If isNewModalState Then
					modal = PermissionType.Read
					nonModal = PermissionType.None
				Else
					modal = PermissionType.Write
					nonModal = PermissionType.Write
				End If

				'Windows
				RalnoRo.WinForms.Base.App.MainForm.SetNonActiveWindows(modal) 'This handles Windows

				RalnoRo.WinForms.Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modal
				RalnoRo.WinForms.Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modal
				fields.DownloadAllButton.ControlPermissions.ModalPermissionType = nonModal

				' The control the edit came from keeps its permission and the others are locked. A
				' grid edit locks the list box and combo, a Select edit locks the grid, and Mixed
				' locks all three.
				If (userInteractionType = UserInteractionType.Grid) Then

					fields.FileListBox.ControlPermissions.ModalPermissionType = modal
					fields.FileSubTypeIDComboBox.ControlPermissions.ModalPermissionType = modal

				ElseIf (userInteractionType = UserInteractionType.Select) Then

					fields.TaxReturnFileGrid.ControlPermissions.ModalPermissionType = modal

				ElseIf (userInteractionType = UserInteractionType.Mixed) Then

					fields.TaxReturnFileGrid.ControlPermissions.ModalPermissionType = modal
					fields.FileListBox.ControlPermissions.ModalPermissionType = modal
					fields.FileSubTypeIDComboBox.ControlPermissions.ModalPermissionType = modal

				End If

				'Grid Columns
				Fields.TaxReturnFileGrid_Columns.ExtOpenFileButton.ControlPermissions.ModalPermissionType = modal

			End If

			' This runs on every call, not only when the modal state flips, because grid validity
			' can change while the screen stays dirty.
			If isNewModalState AndAlso isValid Then
				fields.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Write
			Else
				fields.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.None
			End If

			' Cancel stays available on a new return even with no edits, so the screen can still
			' be closed.
			If isNewModalState OrElse Not fields.TaxReturnID.HasValue Then
				fields.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Write
			Else
				fields.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.None
			End If
			fields.TaxReturnFileGrid.ApplyPermissionType()

		End Sub

		''' <summary>
		''' Performs an increment Validation and if it returns true also Performs a Replace Validation and results returned
		''' </summary>
		''' <remarks>This Function indicates whether the controls on this screen are in a validated state. if there are controls excluded from the validation list then true is returned.
		''' List Validation is determined by using the appropriate Validation Selector Codes based on the current state of this screen.
		'''    </remarks>
		Public Function TaxReturnFileGrid_IsValid() As Boolean

			Dim fields As Fields = _cfg.Fields

			' A grid with no permission or no data never blocks Save.
			If fields.TaxReturnFileGrid.ControlPermissions.CurrentPermissionType = PermissionType.None OrElse fields.TaxReturnFileGrid.Data Is Nothing Then

				Return True

			Else

				' Only rows whose ISVALID is explicitly False count. A null flag compares to
				' Nothing, which the Where clause treats as not matching, so that row is not
				' counted as invalid.
				Dim hasInValidRow As Boolean = (From row In fields.TaxReturnFileGrid.Data Where row.Field(Of Boolean?)(Fields.TaxReturnFileGrid_Columns.COLUMN_ISVALID.ColumnName) = False).Any

				Dim currentGridRow As RalnoRo.WinForms.Controls.Grids.GridRow = fields.TaxReturnFileGrid.CurrentRow(True)
				' When no row is flagged invalid but the grid has edits, the current row is
				' checked directly, because its ISVALID flag may not have been written yet.
				If Not hasInValidRow AndAlso fields.TaxReturnFileGrid.IsDirty AndAlso currentGridRow IsNot Nothing Then

					Return TaxReturnFileGrid_RowIsValid(currentGridRow)

				Else

					Return Not hasInValidRow

				End If

			End If

		End Function

		Public Function TaxReturnFileGrid_RowIsValid(ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow) As Boolean

			Dim fields As Fields = _cfg.Fields

			If row Is Nothing Then
				Return False
			End If

			Dim isDeleted As Boolean = row.ValidationValue(Fields.TaxReturnFileGrid_Columns.COLUMN_ISDELETED)

			Return True

		End Function

		''' <summary>
		''' GetState which returns a State object that indicates the currrent state of the screen
		''' </summary>
		Protected Function GetState() As State

			Dim fields As Fields = _cfg.Fields
			' A new return is one with no TaxReturnID and edit mode is one with it, so exactly one
			' of the first two flags is true.
			Return New State(Not fields.TaxReturnID.HasValue,
											 fields.TaxReturnID.HasValue,
											 Common.Helpers.GeneralHelpers.ExactMatch(fields.HasTaxReturnFile, False),
											 Common.Helpers.GeneralHelpers.ExactMatch(fields.TaxReturnStatusID_IsFinal, True)
											)

		End Function

		''' <summary>
		''' This routine applies the permissions to each Field/Control depending on the permissions set for the security role and the state of the screen
		''' </summary>
		''' <remarks>
		''' The Screen state is assessed then each control is first initialised to None then the GUI state rules are defined for each control.
		''' This is the main driver of the permissions that each control takes for the current state of the screen.
		''' When the current state has been established then the dependency permissions are applied to the control this will be modified by the state conditions
		''' Then all the positive permissions are granted by security role through the ApplyPermissionType Method
		'''    </remarks>
		Public Sub RefreshState()

			Try

				Dim fields As Fields = _cfg.Fields
				_currentState = GetState()

				'State Rules (Note: Any nullable value rules should be set here as they are each separate states. VB ensures precedence top to bottom. IsNew and IsDeleted are the most significant followed by others in the order determined by the developer)
				'This is the main driver of the GUI state depending on the screen's current state

				fields.MainTab.ControlPermissions.ResetState()
				If fields.Tabs.SelectedTab = fields.MainTab.Name Then fields.MainTab.ControlPermissions.ResetState()
				' The save button is reset, restricted and applied only while the Main tab is
				' selected.
				If fields.Tabs.SelectedTab = fields.MainTab.Name Then fields.MainSaveButton.ControlPermissions.ResetState()
				fields.FileListBox.ControlPermissions.ResetState()
				fields.FileSubTypeIDComboBox.ControlPermissions.ResetState()
				fields.DownloadAllButton.ControlPermissions.ResetState()

				' A final return makes the file list, subtype combo and Main tab read-only.
				If _currentState.TaxReturnStatusID_IsFinal Then
					fields.FileListBox.ControlPermissions.StatePermissionType = PermissionType.Read
				End If

				If _currentState.TaxReturnStatusID_IsFinal Then
					fields.FileSubTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Read
				End If

				If _currentState.TaxReturnStatusID_IsFinal Then
					fields.MainTab.ControlPermissions.StatePermissionType = PermissionType.Read
					If fields.Tabs.SelectedTab = fields.MainTab.Name Then fields.MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.Read
				End If

				' Download All is hidden for a new return or when there are no files. Both set
				' None, so their order does not matter.
				If _currentState.Add Then
					fields.DownloadAllButton.ControlPermissions.StatePermissionType = PermissionType.None
				End If

				If _currentState.HasNoTaxReturnFile Then
					fields.DownloadAllButton.ControlPermissions.StatePermissionType = PermissionType.None
				End If

				fields.FileListBox.ControlPermissions.ApplyPermissionType()
				fields.FileSubTypeIDComboBox.ControlPermissions.ApplyPermissionType()
				fields.DownloadAllButton.ControlPermissions.ApplyPermissionType()

				fields.MainTab.ControlPermissions.ApplyPermissionType()
				If fields.Tabs.SelectedTab = fields.MainTab.Name Then fields.MainTab.ControlPermissions.ApplyPermissionType()

				If fields.Tabs.SelectedTab = fields.MainTab.Name Then fields.MainSaveButton.ControlPermissions.ApplyPermissionType()

			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try

		End Sub

		Public Sub MainSaveButton_Click(ByVal sender As System.Object, ByVal e As EventArgs)

			Dim proceed As Boolean = True
			Dim result As Boolean = True
			Dim fields As Fields = _cfg.Fields

			' This catches calls that bypass the button, such as keyboard shortcuts, before the
			' error list is touched.
			If fields.MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Write Then
				Exit Sub
			End If
			fields.UpdateErrorList.Clear()

			Try

				' PreSave can veto the save. If it throws, the exception is logged and the save is
				' dropped without a message to the user.
				_cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
				If Not _cfg.CustomMethodResult.Success Then
					If _cfg.CustomMethodResult.HasMessage Then
						RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
					End If
					Exit Sub
				End If

			Catch ex As Exception
				MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturnFile\TaxReturnFile.Details\BusinessLogic.vb", "MainSaveButton_Click")
				MessageBoxHelper.ShowOK(String.Format("{0} performing the pre save action:{1}{2}{3}", "An error occurred while", vbCrLf, vbCrLf, ex.Message), False)
				Exit Sub
			End Try

			If proceed Then

				If result Then
					result = _cfg.DataBinder.TaxReturnFileGrid_Save()
				End If

				'this is for <<Allow partial success = true>>
				If fields.TaxReturnFileGrid.IsPartialSuccess Then
				End If

				If fields.TaxReturnFileGrid.HasError Then
					' For example, an ErrorCount of 3 gives "3 record(s) could not be saved. ..."
					fields.TaxReturnFileGrid.SaveErrorMessage = $"{fields.TaxReturnFileGrid.ErrorCount} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes."
				Else
					fields.TaxReturnFileGrid.SaveErrorMessage = Nothing
				End If
			End If

			' SaveFile receives False whenever the grid save failed.
			_cfg.DataBinder.SaveFile(If(Not proceed, False, result))

			' On success the whole screen reloads. On failure only the grid reloads and the error
			' message is shown.
			If proceed And result Then
				_cfg.Refresh()
			ElseIf proceed Then
				_cfg.DataBinder.Refresh_TaxReturnFileGrid()

				'if save failed display reason
				If fields.TaxReturnFileGrid.HasError Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(fields.TaxReturnFileGrid.SaveErrorMessage)
			End If
			' Unbound list box entries are cleared after both outcomes.
			ClearUnboundList()
		End Sub

		''' <summary>
		'''Called By Main Form Click Events
		''' </summary>
		''' <param name="sender"></param>
		''' <param name="e"></param>
		Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)

			Dim fields As Fields = _cfg.Fields

			' A new return has nothing to reload. Dirty is cleared and Mixed releases every modal
			' lock before the screen closes.
			If Not fields.TaxReturnID.HasValue Then
				_cfg.DataBinder.IsDirty = False
				Main_RefreshControlPermissions(UserInteractionType.Mixed)
				RalnoRo.WinForms.Base.MainForm.CloseScreen(_cfg)
			Else
				'reset grid count
				fields.TaxReturnFileGrid.ResetCounts()
				'reload the screen to its original state
				_cfg.Refresh()
			End If
			ClearUnboundList()
		End Sub

		Friend Sub TaxReturnFileGrid_Leave(ByVal sender As Object, ByVal e As EventArgs)

			Dim fields As Fields = _cfg.Fields

			'remove row from grid if invalid
			If Not TaxReturnFileGrid_IsValid() AndAlso fields.TaxReturnFileGrid.CurrentRow IsNot Nothing AndAlso fields.TaxReturnFileGrid.CurrentRow.IsNewRow Then
				fields.TaxReturnFileGrid.DeleteCurrentRow()
			End If
		End Sub

		''' <summary>
		''' Applies Tab Count
		''' </summary>
		''' <remarks>This Sub should be called at the end of Private SetScreenTitle Method</remarks>
		Friend Sub ApplyTabCount()

			Dim fields As Fields = _cfg.Fields

			If fields.TaxReturnID.HasValue Then
				' For example, a cached count of 4 gives "Files (4)". A null count concatenates as
				' an empty string, giving "Files ()".
				fields.Tabs.SetCaption("Main", "Files (" & SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(Common.DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNFILECOUNT) & ")")
			Else
				fields.Tabs.SetCaption("Main", "Files")
			End If

		End Sub

		Private Sub ClearUnboundList()
			' Events are suppressed so that clearing the list does not mark the screen dirty and
			' lock it again.
			RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
			_cfg.Fields.FileListBox.ClearUnbound()
			RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
		End Sub

		Public Sub InitialiseDragDrop()

			Dim fields As Fields = _cfg.Fields

			' Old handlers are removed first so that repeated calls never leave two helpers
			' attached to the list box.
			If fields.DragDropHelper IsNot Nothing Then
				fields.DragDropHelper.RemoveHandlers()
				fields.DragDropHelper = Nothing
			End If

			fields.DragDropHelper = New RalnoRo.WinForms.Controls.ListBoxes.ListBoxDragDropHelper(fields.FileListBox)
			fields.FileListBox.AllowDrop = True
			fields.FileListBox.SelectionMode = RalnoRo.WinForms.Controls.ListBoxes.SelectionMode.MultiExtended
			fields.FileListBox.ClearUnbound()
		End Sub

#End Region

	End Class

End Namespace
