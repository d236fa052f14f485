' Keeps the tax return details screen's controls in step with unsaved edits, and supplies its
' validation checks and a snapshot of screen state. Each of the three per-tab refresh methods
' reads the data binder's dirty flag. When that flag differs from what the method last saw, it
' switches the main form into or out of modal mode, setting other windows, both menus, the other
' screen tabs and the shared action buttons to one permission pair. The tab's own Save and Cancel
' buttons are recomputed on every call, and Save also depends on the validation functions.
' GetState packs field flags into a State object.
Imports s = RalnoRo.WinForms
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers

Namespace TaxReturn.Details
Partial Public Class BusinessLogic

#Region "Screen module member variables"
#End Region

#Region "RefreshControlPermissions"
	''' <summary>
	''' Refreshes permissions for the Main tab. Lock-down of other controls happens only on a change
	''' in dirty state, while Save and Cancel are set on every call.
	''' </summary>
	Public Sub Main_RefreshControlPermissions(Optional ByVal userInteractionType As s.Constants.UserInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.None, Optional ByVal gridName As String = Nothing)
		' Holds the dirty flag from the previous call and defaults to False. Because of that
		' default, a first call on a clean binder skips the mode switch and only sets Save and
		' Cancel.
		Static isModalModeStarted As Boolean
		Dim flds As Fields = _cfg.Fields

		' A true value means the data binder holds edits that are not yet saved or cancelled.
		Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
		Dim isValid As Boolean = True
		' Main_IsValid fails when the CCH return version or the tax year is empty, and that keeps
		' Save disabled.
		If Not Main_IsValid() Then
			isValid = False
		End If

		' Runs only on a transition. A first edit gives isDirty True against a stored False, so
		' everything locks. Further calls while still dirty skip this block. Once the binder is
		' clean again, the block runs once more and re-enables everything.
		If isDirty <> isModalModeStarted Then
			isModalModeStarted = isDirty
			s.Base.App.MainForm.IsModal = isDirty

			' The pair differs only in the dirty case: the active area becomes ActiveModal while
			' the competing buttons become Disabled. In the clean case both are Enabled.
			Dim modalPermissionType, nonModalPermissionType As s.Security.PermissionType
			If isDirty Then
				modalPermissionType = s.Security.PermissionType.ActiveModal
				nonModalPermissionType = s.Security.PermissionType.Disabled
			Else
				modalPermissionType = s.Security.PermissionType.Enabled
				nonModalPermissionType = s.Security.PermissionType.Enabled
			End If

			' Enable / disable non-active windows
			s.Base.App.MainForm.SetNonActiveWindows(modalPermissionType)

			' Enable / disable menu dropdown buttons
			s.Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
			' Sets both menus to the modal type, so they are locked or released together with the
			' other windows.
			s.Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType

			' Enable / disable screen tabs
			SetScreenTabModalPermissionType("Main", modalPermissionType)

			' Screen buttons
			flds.DeleteButton.ControlPermissions.ModalPermissionType = nonModalPermissionType
			' While edits are pending, these screen-level buttons are Disabled. Main also covers
			' three extra buttons (mark ready for CCH, edit client, reset CCH export status) that
			' the other tabs leave alone.
			flds.ConfirmButton.ControlPermissions.ModalPermissionType = nonModalPermissionType
			flds.CompleteButton.ControlPermissions.ModalPermissionType = nonModalPermissionType
			flds.CancelTaxReturnButton.ControlPermissions.ModalPermissionType = nonModalPermissionType
			flds.EditTaxReturnFileButton.ControlPermissions.ModalPermissionType = nonModalPermissionType
			flds.ViewChangeLogButton.ControlPermissions.ModalPermissionType = nonModalPermissionType
			flds.ViewProjectButton.ControlPermissions.ModalPermissionType = nonModalPermissionType
			flds.ExportFrontloadChecklistButton.ControlPermissions.ModalPermissionType = nonModalPermissionType
			flds.Main_MarkAsReadyToSendToCCHButton.ControlPermissions.ModalPermissionType = nonModalPermissionType
			flds.Main_EditClientButton.ControlPermissions.ModalPermissionType = nonModalPermissionType
			flds.Main_ResetCCHExportStatusButton.ControlPermissions.ModalPermissionType = nonModalPermissionType
		End If

		' Save needs both unsaved changes and valid data. For example, a dirty record with an
		' empty tax year leaves Save Disabled.
		If isDirty AndAlso isValid Then
			flds.MainSaveButton.ControlPermissions.ModalPermissionType = s.Security.PermissionType.Enabled
		Else
			flds.MainSaveButton.ControlPermissions.ModalPermissionType = s.Security.PermissionType.Disabled
		End If

		' Cancel stays enabled for a record with no TaxReturnID even when nothing is dirty. A
		' clean record that has an ID gets a disabled Cancel.
		If isDirty OrElse Not flds.TaxReturnID.HasValue Then
			flds.MainCancelButton.ControlPermissions.ModalPermissionType = s.Security.PermissionType.Enabled
		Else
			flds.MainCancelButton.ControlPermissions.ModalPermissionType = s.Security.PermissionType.Disabled
		End If

		' This only drops the local reference; the Fields object itself stays owned by _cfg.
		flds = Nothing
	End Sub
	''' <summary>
	''' Does the same as the Main refresh, but for the Filing tab. isValid is never set to False
	''' here, so Save depends only on the dirty flag. This tab also sets a shorter list of screen
	''' buttons.
	''' </summary>
	Public Sub Filing_RefreshControlPermissions(Optional ByVal userInteractionType As s.Constants.UserInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.None, Optional ByVal gridName As String = Nothing)
		' This variable is separate from the ones in the other refresh methods, so each tab
		' detects its own transitions.
		Static isModalModeStarted As Boolean
		Dim flds As Fields = _cfg.Fields

		Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
		' No validation function is called for this tab, so the value stays True.
		Dim isValid As Boolean = True

		' Same transition rule as the Main tab: the block runs only when the dirty state changes.
		If isDirty <> isModalModeStarted Then
			isModalModeStarted = isDirty
			s.Base.App.MainForm.IsModal = isDirty

			Dim modalPermissionType, nonModalPermissionType As s.Security.PermissionType
			If isDirty Then
				modalPermissionType = s.Security.PermissionType.ActiveModal
				nonModalPermissionType = s.Security.PermissionType.Disabled
			Else
				modalPermissionType = s.Security.PermissionType.Enabled
				nonModalPermissionType = s.Security.PermissionType.Enabled
			End If

			' Enable / disable non-active windows
			s.Base.App.MainForm.SetNonActiveWindows(modalPermissionType)

			' Enable / disable menu dropdown buttons
			s.Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
			s.Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType

			' Enable / disable screen tabs
			SetScreenTabModalPermissionType("Filing", modalPermissionType)

			' Screen buttons
			flds.DeleteButton.ControlPermissions.ModalPermissionType = nonModalPermissionType
			flds.ConfirmButton.ControlPermissions.ModalPermissionType = nonModalPermissionType
			flds.CompleteButton.ControlPermissions.ModalPermissionType = nonModalPermissionType
			flds.CancelTaxReturnButton.ControlPermissions.ModalPermissionType = nonModalPermissionType
			flds.EditTaxReturnFileButton.ControlPermissions.ModalPermissionType = nonModalPermissionType
			flds.ViewChangeLogButton.ControlPermissions.ModalPermissionType = nonModalPermissionType
			flds.ViewProjectButton.ControlPermissions.ModalPermissionType = nonModalPermissionType
			flds.ExportFrontloadChecklistButton.ControlPermissions.ModalPermissionType = nonModalPermissionType
		End If

		If isDirty AndAlso isValid Then
			flds.FilingSaveButton.ControlPermissions.ModalPermissionType = s.Security.PermissionType.Enabled
		Else
			flds.FilingSaveButton.ControlPermissions.ModalPermissionType = s.Security.PermissionType.Disabled
		End If

		If isDirty OrElse Not flds.TaxReturnID.HasValue Then
			flds.FilingCancelButton.ControlPermissions.ModalPermissionType = s.Security.PermissionType.Enabled
		Else
			flds.FilingCancelButton.ControlPermissions.ModalPermissionType = s.Security.PermissionType.Disabled
		End If

		flds = Nothing
	End Sub
	''' <summary>
	''' Does the same for the complexity tab, but dirtiness and validity also come from the
	''' complexity grid. The grid's own refresh button is locked while edits are pending.
	''' </summary>
	Public Sub TaxReturnComplexity_RefreshControlPermissions(Optional ByVal userInteractionType As s.Constants.UserInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.None, Optional ByVal gridName As String = Nothing)
		Static isModalModeStarted As Boolean
		Dim flds As Fields = _cfg.Fields

		Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
		' Grid edits that have not reached the binder still count as dirty. So Save, Cancel and
		' the lock-down react to a grid edit alone.
		If _cfg.Fields.TaxReturnComplexityGrid.IsDirty Then isDirty = True
		Dim isValid As Boolean = True
		' Validity comes from the grid check. A grid row flagged invalid keeps Save disabled.
		If Not TaxReturnComplexityGrid_IsValid() Then
			isValid = False
		End If

		If isDirty <> isModalModeStarted Then
			isModalModeStarted = isDirty
			s.Base.App.MainForm.IsModal = isDirty

			Dim modalPermissionType, nonModalPermissionType As s.Security.PermissionType
			If isDirty Then
				modalPermissionType = s.Security.PermissionType.ActiveModal
				nonModalPermissionType = s.Security.PermissionType.Disabled
			Else
				modalPermissionType = s.Security.PermissionType.Enabled
				nonModalPermissionType = s.Security.PermissionType.Enabled
			End If

			' Enable / disable non-active windows
			s.Base.App.MainForm.SetNonActiveWindows(modalPermissionType)

			' Enable / disable menu dropdown buttons
			s.Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
			s.Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType

			' Enable / disable screen tabs
			SetScreenTabModalPermissionType("TaxReturnComplexity", modalPermissionType)

			' Screen buttons
			flds.DeleteButton.ControlPermissions.ModalPermissionType = nonModalPermissionType
			flds.ConfirmButton.ControlPermissions.ModalPermissionType = nonModalPermissionType
			flds.CompleteButton.ControlPermissions.ModalPermissionType = nonModalPermissionType
			flds.CancelTaxReturnButton.ControlPermissions.ModalPermissionType = nonModalPermissionType
			flds.EditTaxReturnFileButton.ControlPermissions.ModalPermissionType = nonModalPermissionType
			flds.ViewChangeLogButton.ControlPermissions.ModalPermissionType = nonModalPermissionType
			flds.ViewProjectButton.ControlPermissions.ModalPermissionType = nonModalPermissionType
			flds.ExportFrontloadChecklistButton.ControlPermissions.ModalPermissionType = nonModalPermissionType
			' This button exists only on this tab and is locked together with the shared action
			' buttons.
			flds.TaxReturnComplexity_TaxReturnComplexity_RefreshButton.ControlPermissions.ModalPermissionType = nonModalPermissionType
		End If

		If isDirty AndAlso isValid Then
			flds.TaxReturnComplexitySaveButton.ControlPermissions.ModalPermissionType = s.Security.PermissionType.Enabled
		Else
			flds.TaxReturnComplexitySaveButton.ControlPermissions.ModalPermissionType = s.Security.PermissionType.Disabled
		End If

		' The Cancel rule matches the other tabs, but here isDirty includes grid-only edits.
		If isDirty OrElse Not flds.TaxReturnID.HasValue Then
			flds.TaxReturnComplexityCancelButton.ControlPermissions.ModalPermissionType = s.Security.PermissionType.Enabled
		Else
			flds.TaxReturnComplexityCancelButton.ControlPermissions.ModalPermissionType = s.Security.PermissionType.Disabled
		End If

		' if have grid based on TaxScreens TaxForms, they need to follow 'AllowsEdit' property
		flds.TaxReturnComplexityGrid.ApplyPermissionType()

		' As in the other refresh methods, this clears only the local reference; the grid's own
		' permissions were already applied.
		flds = Nothing
	End Sub
	''' <summary>
	''' Applies one permission type to every screen tab except the one named. For example, "Filing"
	''' changes Main, TaxReturnComplexity, CCHExportError and TaxReturn_WinScreen but leaves Filing
	''' as it is. A name that matches none of the five changes all of them, including the active
	''' tab.
	''' </summary>
	Friend Sub SetScreenTabModalPermissionType(ByVal excludeScreenTab As String, ByVal permissionType As s.Security.PermissionType)
		Dim flds As Fields = _cfg.Fields

		' Enable / disable screen tabs
		If excludeScreenTab <> "Main" Then flds.MainTab.ControlPermissions.ModalPermissionType = permissionType
		' Each tab is compared against the excluded name on its own line, so adding a tab means
		' adding one line of the same form.
		If excludeScreenTab <> "Filing" Then flds.FilingTab.ControlPermissions.ModalPermissionType = permissionType
		If excludeScreenTab <> "TaxReturnComplexity" Then flds.TaxReturnComplexityTab.ControlPermissions.ModalPermissionType = permissionType
		If excludeScreenTab <> "CCHExportError" Then flds.CCHExportErrorTab.ControlPermissions.ModalPermissionType = permissionType
		If excludeScreenTab <> "TaxReturn_WinScreen" Then flds.TaxReturn_WinScreenTab.ControlPermissions.ModalPermissionType = permissionType

		flds = Nothing
	End Sub
#End Region

#Region "Validation Functions"
	''' <summary>
	''' Returns False as soon as either required value is Nothing, checked in the order shown; other
	''' fields are not checked.
	''' </summary>
	Public Function Main_IsValid() As Boolean
		Dim flds As Fields = _cfg.Fields

		' Validate required controls
		If flds.CCHReturnVersionTextBox.Value Is Nothing Then Return False
		If flds.TaxYearTextBox.Value Is Nothing Then Return False

		Return True
	End Function

	''' <summary>
	''' Decides whether the complexity grid blocks saving, working through the cases from cheapest
	''' to most detailed.
	''' </summary>
	Public Function TaxReturnComplexityGrid_IsValid() As Boolean
		Dim flds As Fields = _cfg.Fields

		' If control is not enabled, or there is no data, then it is valid
		If flds.TaxReturnComplexityGrid.ControlPermissions.CurrentPermissionType = s.Security.PermissionType.Disabled Then Return True
		' When no data is bound, there are no rows to check.
		If flds.TaxReturnComplexityGrid.Data Is Nothing Then Return True

		' If we have invalid rows in the database, then the screen is invalid
		Dim hasInvalidRows As Boolean = (From row As DataRow In flds.TaxReturnComplexityGrid.Data
																		 Where Not row.Field(Of Boolean?)(Fields.TaxReturnComplexityGrid_Columns.COLUMN_ISVALID.ColumnName)
																		 Select row).Any()
		' Rows whose validity column is null give a null condition, and the Where clause treats
		' that as not matching. For example, rows flagged True, null and False give exactly one
		' invalid row, so the result is False.
		If hasInvalidRows Then Return False

		' If we have a row that is newly dirty, then that row decides whether the screen is valid
		Dim currentRow As s.Controls.Grids.GridRow = flds.TaxReturnComplexityGrid.CurrentRow()
		' The first condition is always true at this point, because invalid rows have already
		' returned. When the grid is dirty and has a current row, that row's check decides the
		' result.
		If Not hasInvalidRows AndAlso flds.TaxReturnComplexityGrid.IsDirty AndAlso currentRow IsNot Nothing Then Return TaxReturnComplexityGrid_RowIsValid(currentRow)

		' Else the screen is valid
		Return True
	End Function

	''' <summary>
	''' Checks a single grid row. The only rule is that a row must exist, so it returns False only
	''' for Nothing.
	''' </summary>
	Public Function TaxReturnComplexityGrid_RowIsValid(ByVal row As s.Controls.Grids.GridRow) As Boolean
		Dim flds As Fields = _cfg.Fields

		' Validate required controls
		If row Is Nothing Then Return False

		' Any non-null row passes, so a dirty grid with a current row is valid once no stored rows
		' are flagged invalid.
		Return True
	End Function
#End Region

#Region "Navigations"
	''' <summary>
	''' Builds a State from the current field values to guide navigation. Nothing on the screen is
	''' changed.
	''' </summary>
	Protected Function GetState() As State
		Dim flds As Fields = _cfg.Fields

		' Arguments are positional Booleans, so their order must match the State constructor
		' exactly. Each combo expression is True when nothing is selected or the selected row's
		' flag does not match True. For example, an FBAR combo whose row has ISYES True gives
		' False. The all-export-success flag is the only one matched against False.
		Dim screenState As New State(
		Not flds.TaxReturnID.HasValue _
		, (Not flds.CapitalGainYNAnswerIDComboBox.SelectedValue.HasValue _
		OrElse Not GeneralHelpers.ExactMatch(flds.CapitalGainYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(Silos.YNAnswer.Fields.ISYES), True)) _
		, GeneralHelpers.ExactMatch(flds.CCHExportStatusID_HasNoError, True) _
		, GeneralHelpers.ExactMatch(flds.CCHExportStatusID_IsExportFailed, True) _
		, GeneralHelpers.ExactMatch(flds.CCHExportStatusID_IsExportSuccess, True) _
		, GeneralHelpers.ExactMatch(flds.CCHExportStatusID_IsExportWithWarning, True) _
		, GeneralHelpers.ExactMatch(flds.CCHExportStatusID_IsReadyToSendToCCH, True) _
		, flds.TaxReturnID.HasValue _
		, (Not flds.FBARYNAnswerIDComboBox.SelectedValue.HasValue _
		OrElse Not GeneralHelpers.ExactMatch(flds.FBARYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(Silos.YNAnswer.Fields.ISYES), True)) _
		, (Not flds.FilingStatusIDComboBox.SelectedValue.HasValue _
		OrElse Not GeneralHelpers.ExactMatch(flds.FilingStatusIDComboBox.SelectedDataRow.Field(Of Boolean)(Silos.FilingStatus.Fields.ISMARRIEDFILINGJOINTLY), True)) _
		, (Not flds.Form3520YNAnswerIDComboBox.SelectedValue.HasValue _
		OrElse Not GeneralHelpers.ExactMatch(flds.Form3520YNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(Silos.YNAnswer.Fields.ISYES), True)) _
		, (Not flds.Form5471YNAnswerIDComboBox.SelectedValue.HasValue _
		OrElse Not GeneralHelpers.ExactMatch(flds.Form5471YNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(Silos.YNAnswer.Fields.ISYES), True)) _
		, (Not flds.Form8621YNAnswerIDComboBox.SelectedValue.HasValue _
		OrElse Not GeneralHelpers.ExactMatch(flds.Form8621YNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(Silos.YNAnswer.Fields.ISYES), True)) _
		, (Not flds.Form8858YNAnswerIDComboBox.SelectedValue.HasValue _
		OrElse Not GeneralHelpers.ExactMatch(flds.Form8858YNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(Silos.YNAnswer.Fields.ISYES), True)) _
		, (Not flds.Form8865YNAnswerIDComboBox.SelectedValue.HasValue _
		OrElse Not GeneralHelpers.ExactMatch(flds.Form8865YNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(Silos.YNAnswer.Fields.ISYES), True)) _
		, (Not flds.Form8938YNAnswerIDComboBox.SelectedValue.HasValue _
		OrElse Not GeneralHelpers.ExactMatch(flds.Form8938YNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(Silos.YNAnswer.Fields.ISYES), True)) _
		, GeneralHelpers.ExactMatch(flds.HasNoMaritalStatus, True) _
		, GeneralHelpers.ExactMatch(flds.IsNotValidNationality, True) _
		, GeneralHelpers.ExactMatch(flds.CCHExportStatusID_IsAllExportSuccess, False) _
		, (Not flds.RentalPropertyYNAnswerIDComboBox.SelectedValue.HasValue _
		OrElse Not GeneralHelpers.ExactMatch(flds.RentalPropertyYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(Silos.YNAnswer.Fields.ISYES), True)) _
		, (Not flds.SelfEmploymentYNAnswerIDComboBox.SelectedValue.HasValue _
		OrElse Not GeneralHelpers.ExactMatch(flds.SelfEmploymentYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(Silos.YNAnswer.Fields.ISYES), True)) _
		, GeneralHelpers.ExactMatch(flds.TaxReturnStatusID_IsCancelled, True) _
		, GeneralHelpers.ExactMatch(flds.TaxReturnStatusID_IsComplete, True) _
		, GeneralHelpers.ExactMatch(flds.TaxReturnStatusID_IsFFEligibilityReview, True) _
		, GeneralHelpers.ExactMatch(flds.TaxReturnStatusID_IsFrontLoadReviewPassed, True) _
		, GeneralHelpers.ExactMatch(flds.TaxReturnStatusID_IsFrontLoadReviewRequired, True) _
		, GeneralHelpers.ExactMatch(flds.TaxReturnStatusID_IsInFrontLoadReview, True) _
		, GeneralHelpers.ExactMatch(flds.TaxReturnStatusID_IsOpen, True) _
		, GeneralHelpers.ExactMatch(flds.TaxReturnStatusID_IsProformaPending, True) _
		, GeneralHelpers.ExactMatch(flds.TaxReturnStatusID_IsRejected, True))
		' Returns a new instance built on every call; it is not cached.
		Return screenState
	End Function
#End Region

End Class
End Namespace
