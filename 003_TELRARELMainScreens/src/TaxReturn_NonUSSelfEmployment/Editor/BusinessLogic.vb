' Drives the non-US self-employment tab of a tax return editor: it handles the add and edit
' buttons, the grid of existing entries, the yes/no answer combo, keyboard shortcuts, and save and
' cancel. Each control keeps separate permission layers: modal permissions follow whether the data
' binder is dirty, and state permissions follow the flags that GetState reads from the fields.
' Child editors open as dialogs, and this screen refreshes itself or its grid when they return.
' Any unexpected exception in an event handler goes to SetAbortAndClose, and if the abort flag is
' then set the screen is reported through ScreenCriticalError.
#Region "Imports"

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security

Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Imports TELRAREL.Main.Screens.TaxReturn_NonUSSelfEmployment.Editor.ControlExtensions

#End Region
Namespace TaxReturn_NonUSSelfEmployment.Editor

	Public Class BusinessLogic

		#Region "Declarations"

		''' <summary>
		''' Screen configuration that gives access to fields, the data binder, dialog form and spawn
		''' parameters; every method here works through it.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' Set by RefreshState from GetState, through the auto-property backing field
		''' _currentState.
		''' </summary>
		Friend ReadOnly Property CurrentState As State

		#End Region
		#Region "Public Methods"

		Public Sub New(ByVal config As Configuration)
		  _cfg = config
		End Sub

		''' <summary>
		''' Opens the child editor for a new entry under the current TaxReturnID. The screen
		''' refreshes only if it has no unsaved edits, so a reload cannot discard them. It also
		''' needs the dialog not to have been cancelled, unless the dialog reports a row-version
		''' validation.
		''' </summary>
		Public Sub MAIN_ADDTAXSELFEMPLOYMENT_NONUSBUTTON_Click(sender As Object, e As EventArgs)

		  With _cfg

		    With .Fields

		      Dim sr As ScreenResult = App.MainForm.OpenDialog(GetType(TaxSelfEmployment_NonUS.Editor.Configuration), New TaxSelfEmployment_NonUS.Editor.SpawnParameters With {
		                                                                                                           .TaxReturnID = _cfg.Fields.TaxReturnID
		                                                                                                           })

		      If Not _cfg.DataBinder.IsDirty Then

		        If sr.Result <> DialogResult.Cancel OrElse sr.HasRowVersionValidation Then

		          _cfg.Refresh()

		        End If

		      End If

		    End With
		  End With

		End Sub

		''' <summary>
		''' F7 and F8 move focus backward and forward from the active control. F12 and F11 highlight
		''' Save and Cancel. Alt+S and Alt+C run the handlers only when the button's current
		''' permission is Normal, so the shortcut is gated exactly like the button.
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

		      ElseIf e.Alt And e.KeyCode = Keys.S Then

		        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Normal Then

		          .Fields.MainSaveButton.Select()

		          .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)

		        End If

		      ElseIf e.KeyCode = Keys.F11 Then

		        _cfg.Fields.MainCancelButton.Highlight()

		      ElseIf e.Alt And e.KeyCode = Keys.C Then

		        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Normal Then

		          .Fields.MainCancelButton.Select()

		          .BusinessLogic.CancelButton_Click(Nothing, Nothing)

		        End If

		      End If

		    End With

		  Catch ex As ScreenDataException

		    _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

		  Catch ex As Exception

		    _cfg.SetAbortAndClose(ex)

		  Finally

		    If _cfg.IsAbortAndClose Then

		      MainForm.ScreenCriticalError(_cfg)

		    End If

		  End Try

		End Sub

		''' <summary>
		''' Initialises the grid lazily, then refreshes its state permissions before any data load.
		''' Data is reloaded only when the screen is not yet initialised, the grid is dirty, or
		''' Grid_DATA is not valid; after a load the grid's dependency permission becomes Normal.
		''' </summary>
		Public Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)

		  If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

		  _cfg.BusinessLogic.RefreshState_Grid()

		  If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then

		    _cfg.DataBinder.Refresh_Grid()

		    _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Normal

		  End If

		End Sub

		''' <summary>
		''' Only the state layer is reset and set here. The grid is disabled when there are no
		''' entries. The edit column button is disabled if any of three flags holds: invalid
		''' nationality, an answer other than yes, or a final return.
		''' </summary>
		Public Sub RefreshState_Grid()

		  Try

		    With _cfg.Fields

		      Dim state As State = GetState()

		      .Grid.ControlPermissions.ResetState()

		      Fields.Grid_Columns.EditTaxSelfEmployment_NonUSButton.ControlPermissions.ResetState()

		      If state.HasNoTaxSelfEmployment_NonUS Then

		        .Grid.ControlPermissions.StatePermissionType = PermissionType.Disabled

		      End If

		      If state.IsNotValidNationality Then

		        Fields.Grid_Columns.EditTaxSelfEmployment_NonUSButton.ControlPermissions.StatePermissionType = PermissionType.Disabled

		      End If

		      If state.NonUSSelfEmploymentYNAnswerID_IsNotYes Then Fields.Grid_Columns.EditTaxSelfEmployment_NonUSButton.ControlPermissions.StatePermissionType = PermissionType.Disabled

		      If state.TaxReturnStatusID_IsFinal Then Fields.Grid_Columns.EditTaxSelfEmployment_NonUSButton.ControlPermissions.StatePermissionType = PermissionType.Disabled

		      Fields.Grid_Columns.EditTaxSelfEmployment_NonUSButton.ControlPermissions.ApplyPermissionType()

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

		''' <summary>
		''' The button name is upper-cased before matching, so callers may pass any case.
		''' </summary>
		Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)

		  With _cfg.Fields

		    Select Case buttonName.ToUpper

		      Case "GRID_EDITTAXSELFEMPLOYMENT_NONUSBUTTON"

		        ' Rows without a TaxSelfEmploymentID open no dialog.
		        If row.Value(Fields.Grid_Columns.TaxSelfEmploymentID) IsNot Nothing Then

		          Dim sr As ScreenResult = App.MainForm.OpenDialog(GetType(TaxSelfEmployment_NonUS.Editor.Configuration), New TaxSelfEmployment_NonUS.Editor.SpawnParameters With {
		                                                                                                           .TaxSelfEmploymentID = CType(row.Value(Fields.Grid_Columns.TaxSelfEmploymentID), Integer?)
		                                                                                                           })

		          If sr.Result <> DialogResult.Cancel OrElse sr.HasRowVersionValidation Then

		            ' With unsaved edits pending, only the grid is reloaded so the edits survive;
		            ' otherwise the whole screen is refreshed.
		            If _cfg.DataBinder.IsDirty Then _cfg.DataBinder.Refresh_Grid() Else _cfg.Refresh()

		          End If

		        End If

		    End Select

		  End With

		End Sub

		#End Region
		#Region "Friend Methods"

		''' <summary>
		''' A double-click acts as the edit button, but only if that button would be usable. It must
		''' be Normal, or ModalOnly while it is not a data action and its permissions are not in
		''' modal mode.
		''' </summary>
		Friend Sub Grid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)

		  With _cfg.Fields

		    If Fields.Grid_Columns.EditTaxSelfEmployment_NonUSButton.ControlPermissions.CurrentPermissionType = PermissionType.Normal _
		      OrElse (Fields.Grid_Columns.EditTaxSelfEmployment_NonUSButton.ControlPermissions.CurrentPermissionType = PermissionType.ModalOnly AndAlso Not Fields.Grid_Columns.EditTaxSelfEmployment_NonUSButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditTaxSelfEmployment_NonUSButton.ControlPermissions.IsModal) Then

		      Grid_ButtonClick(sender, "GRID_EDITTAXSELFEMPLOYMENT_NONUSBUTTON", row)

		    End If

		  End With

		End Sub

		#End Region
		#Region "Control Events"

		''' <summary>
		''' Order matters here. The binder is marked dirty first, so the modal permissions see the
		''' edit. State permissions are recomputed afterwards because the answer feeds
		''' NonUSSelfEmploymentYNAnswerID_IsNotYes.
		''' </summary>
		Public Sub NonUSSelfEmploymentYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

		  Try

		    With _cfg.Fields

		      _cfg.DataBinder.IsDirty = True

		      Main_RefreshControlPermissions(Nothing)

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
		#Region "Main Tab"

		Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

		  ' Static local that keeps its value between calls on this instance and starts as False.
		  ' A first call on a clean screen therefore skips the modal block below.
		  Static lastIsDirty As Boolean
		  Dim Main_NormalOrDisabled, Main_ModalOnlyOrDisabled As PermissionType

		  With _cfg.Fields

		    Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
		    Dim isValid As Boolean = True

		    ' Modal permissions are rewritten only when dirtiness flips. Example: clean to dirty
		    ' makes the combo and edit button ModalOnly and disables Add; dirty to clean makes all
		    ' three Normal.
		    If isDirty <> lastIsDirty Then

		      lastIsDirty = isDirty

		      If isDirty Then

		        Main_NormalOrDisabled = PermissionType.ModalOnly
		        Main_ModalOnlyOrDisabled = PermissionType.Disabled

		      Else

		        Main_NormalOrDisabled = PermissionType.Normal
		        Main_ModalOnlyOrDisabled = PermissionType.Normal

		      End If

		      Select Case userInteractionType

		        Case UserInteractionType.DataBinding

		          .NonUSSelfEmploymentYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = Main_NormalOrDisabled

		        Case UserInteractionType.UserModification

		          .NonUSSelfEmploymentYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = Main_NormalOrDisabled

		      End Select

		      .Main_AddTaxSelfEmployment_NonUSButton.ControlPermissions.ModalPermissionType = Main_ModalOnlyOrDisabled

		      Fields.Grid_Columns.EditTaxSelfEmployment_NonUSButton.ControlPermissions.ModalPermissionType = Main_NormalOrDisabled

		    End If

		    ' Save's modal permission is re-evaluated on every call: Normal when dirty, Disabled
		    ' when clean.
		    If isDirty AndAlso isValid Then

		      .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Normal

		    Else

		      .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled

		    End If

		    ' When clean, Cancel shows its default caption; once edits exist it reads "&Cancel".
		    If Not isDirty Then

		      .MainCancelButton.ResetCaption()

		    Else

		      .MainCancelButton.Caption = "&Cancel"

		    End If

		    .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Normal
		    .Grid.ApplyPermissionType()

		  End With

		End Sub

		''' <summary>
		''' The answer counts as not-yes when nothing is selected, or when the selected row's ISYES
		''' field fails the ExactMatch check against True. HasTaxSelfEmployment_NonUS is checked
		''' with ExactMatch against False to give the no-entries flag.
		''' </summary>
		Protected Function GetState() As State

		  With _cfg.Fields

		    Return New State(Not .TaxReturnID.HasValue, .TaxReturnID.HasValue, ExactMatch(.HasTaxSelfEmployment_NonUS, False), ExactMatch(.IsNotValidNationality, True), Not .NonUSSelfEmploymentYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not ExactMatch(.NonUSSelfEmploymentYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True), ExactMatch(.TaxReturnStatusID_IsFinal, True))

		  End With
		End Function


		''' <summary>
		''' Resets the state layer of the combo, Add and Save, then sets it again. Example: a final
		''' return makes the combo and Save ModalOnly and disables Add. Permissions are applied only
		''' after all flags are set, so the last setting wins.
		''' </summary>
		Public Sub RefreshState()

		  Try

		    With _cfg.Fields

		      _currentState = GetState()

		      .MainSaveButton.ControlPermissions.ResetState()
		      .NonUSSelfEmploymentYNAnswerIDComboBox.ControlPermissions.ResetState()
		      .Main_AddTaxSelfEmployment_NonUSButton.ControlPermissions.ResetState()

		      If _currentState.IsNotValidNationality Then .NonUSSelfEmploymentYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ModalOnly
		      If _currentState.TaxReturnStatusID_IsFinal Then .NonUSSelfEmploymentYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ModalOnly

		      If _currentState.IsNotValidNationality Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ModalOnly
		      If _currentState.TaxReturnStatusID_IsFinal Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ModalOnly

		      If _currentState.IsNotValidNationality Then .Main_AddTaxSelfEmployment_NonUSButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
		      If _currentState.NonUSSelfEmploymentYNAnswerID_IsNotYes Then .Main_AddTaxSelfEmployment_NonUSButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
		      If _currentState.TaxReturnStatusID_IsFinal Then .Main_AddTaxSelfEmployment_NonUSButton.ControlPermissions.StatePermissionType = PermissionType.Disabled

		      .NonUSSelfEmploymentYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
		      .Main_AddTaxSelfEmployment_NonUSButton.ControlPermissions.ApplyPermissionType()
		      .MainSaveButton.ControlPermissions.ApplyPermissionType()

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
		#Region "Save/Cancel"

		Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
		  Dim isSuccessful As Boolean = True

		  With _cfg.Fields
		    ' The button's permission check is repeated here because keyboard shortcuts and direct
		    ' calls reach this method as well.
		    If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Normal Then Return

		    ' A false result from the binder's pre-save step stops the save before custom steps
		    ' run.
		    If Not _cfg.DataBinder.Main_PreSave() Then Return

		    Try
		      ' A failing or throwing custom pre-save step cancels the save. An exception is
		      ' logged and shown.
		      _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)

		      If Not _cfg.CustomMethodResult.Success Then
		        If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
		        Exit Sub
		      End If
		    Catch ex As Exception
		      MainForm.LogCustomMethodException(ex)
		      MessageBoxHelper.ShowOK(String.Format("{0} performing the pre save action:{1}{2}{3}", "An error occurred while", vbCrLf, vbCrLf, ex.Message), False)
		      Exit Sub
		    End Try

		    ' isSuccessful is never changed from True here, so the outcome rests on Main_Save's
		    ' result.
		    Dim isSaved As Boolean = _cfg.DataBinder.Main_Save()

		    If isSaved And isSuccessful Then
		      ' Close-on-save ends the dialog with OK. Otherwise the screen reloads, with
		      ' TaxReturnID copied into the spawn parameters first so the refresh loads the record
		      ' just saved.
		      If _cfg.IsCloseOnSave Then
		        _cfg.DialogForm.DialogResult = DialogResult.OK
		      Else
		        If Not _cfg.IsResetOnSave Then
		          _cfg.IsInitialised = False
		          _cfg.SpawnParameters.TaxReturnID = .TaxReturnID
		          _cfg.Refresh()
		        End If
		      End If
		    End If

		    ' Reset-on-save refreshes using the existing spawn parameters. This also runs after
		    ' IsCloseOnSave sets DialogResult if both flags are set.
		    If isSaved And isSuccessful AndAlso _cfg.IsResetOnSave Then
		      _cfg.IsInitialised = False
		      _cfg.Refresh()
		    End If

		  End With
		End Sub


		''' <summary>
		''' Closes with Cancel and does not check for unsaved edits first.
		''' </summary>
		Public Sub CancelButton_Click(sender As Object, e As EventArgs)

		  With _cfg.Fields

		    _cfg.DialogForm.DialogResult = DialogResult.Cancel
		    _cfg.DialogForm.Close()

		  End With

		End Sub

		#End Region
	End Class

End Namespace
