Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Constants

Namespace TaxReturn_NonUSTaxPaid.Editor

Partial Public Class BusinessLogic

''' <summary>
''' Holds the dirty flag seen on the last call. The permissions of the combos, add button and grid
''' edit button are rewritten only when the flag changes. It starts False, so a first call with
''' clean data skips that block.
''' </summary>
Private _mainTabSection_IsDirty As Boolean

''' <summary>
''' Example: on the first answer change IsDirty becomes True and differs from the stored False. The
''' add button gets Deny, the grid edit button View, Save Edit, and Cancel the caption
''' "&amp;Cancel". A second change finds the flags equal, so only Save, Cancel and the grid are
''' reapplied.
''' </summary>
Public Sub Main_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType,
										  Optional gridName As String = Nothing)
	Dim screenFields As Fields = _cfg.Fields

	Dim isDirty_New As Boolean = _cfg.DataBinder.IsDirty
	' Never changes, so Save's permission follows the dirty flag alone.
	Dim isNormal_New As Boolean = True

	Dim textbox_perm_type As RalnoRo.WinForms.Security.PermissionType
	Dim label_perm_type As RalnoRo.WinForms.Security.PermissionType

	If isDirty_New <> _mainTabSection_IsDirty Then

		_mainTabSection_IsDirty = isDirty_New

		If isDirty_New Then
			textbox_perm_type = PermissionType.View
			label_perm_type = PermissionType.Deny
		Else
			textbox_perm_type = PermissionType.Edit
			label_perm_type = PermissionType.Edit
		End If

		' Only Modal and DependencyAction set the combos; DataAction keeps them editable while the
		' user answers.
		If userInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.Modal Then

			screenFields.NonUSTaxReturnFileYNAnswerIDComboBox.ControlPermissions _
				.ModalPermissionType = textbox_perm_type
			screenFields.NonUSTaxReturnYNAnswerIDComboBox.ControlPermissions _
				.ModalPermissionType = textbox_perm_type
			screenFields.NonUSTaxYNAnswerIDComboBox.ControlPermissions _
				.ModalPermissionType = textbox_perm_type

		ElseIf userInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.DataAction Then

		ElseIf userInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.DependencyAction Then
			screenFields.NonUSTaxReturnFileYNAnswerIDComboBox.ControlPermissions _
				.ModalPermissionType = textbox_perm_type
			screenFields.NonUSTaxReturnYNAnswerIDComboBox.ControlPermissions _
				.ModalPermissionType = textbox_perm_type
			screenFields.NonUSTaxYNAnswerIDComboBox.ControlPermissions _
				.ModalPermissionType = textbox_perm_type

		End If

		screenFields.Main_AddTaxPayment_NonUSButton.ControlPermissions _
				.ModalPermissionType = label_perm_type
		Fields.Grid_Columns.EditTaxPayment_NonUSButton.ControlPermissions _
				.ModalPermissionType = textbox_perm_type

	End If

	' Save is allowed only while there are unsaved changes.
	If isDirty_New AndAlso isNormal_New Then
		screenFields.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
	Else
		screenFields.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
	End If

	If isDirty_New = False Then
		screenFields.MainCancelButton.ResetCaption()
	Else
		screenFields.MainCancelButton.Caption = "&Cancel"
	End If
	' Cancel stays usable whether or not the data is dirty.
	screenFields.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Edit


	screenFields.Grid.ApplyPermissionType()


End Sub

End Class
End Namespace
