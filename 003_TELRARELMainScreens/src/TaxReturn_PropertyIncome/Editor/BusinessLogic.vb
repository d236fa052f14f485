' Drives the property-income step of a tax return editor: it turns the screen's field values into
' a State, and from that State and the binder's dirty flag decides which controls are available,
' restricted or invisible. The combo box change handler marks the screen dirty, then recomputes
' the modal permissions and the state permissions, in that order. Grid refreshes compute the
' grid's own state separately and reload its data only when needed. Child dialogs for adding or
' editing a tax property reload this screen afterwards unless they were cancelled. Saving runs the
' binder pre-save, then a custom pre-save, then the binder save, before closing or refreshing.
Option Explicit On
Option Infer Off

Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_PropertyIncome.Editor
''' <summary>
''' Every member works through the Configuration given to the constructor, which supplies the
''' fields, the data binder, the dialog form and the refresh and abort hooks.
''' </summary>
Public Class BusinessLogic

#Region " State Machine "

   Private ReadOnly _cfg As Configuration
   ''' <summary>
   ''' Set only by RefreshState, so it holds no computed state until RefreshState first runs.
   ''' </summary>
   Private _currentState As State

   Friend ReadOnly Property CurrentState As State
      Get
         Return _currentState
      End Get
   End Property

#End Region

#Region " Public Methods "

   Public Sub New(config As Configuration)
      _cfg = config
   End Sub

#End Region

#Region " Custom Constants "

#End Region

#Region " Custom ClickOnce Updates "

   ''' <summary>
   ''' Opens the tax property editor for the current return as a dialog, then decides whether this
   ''' screen needs reloading.
   ''' </summary>
   Public Sub MAIN_ADDTAXPROPERTYBUTTON_Click(sender As Object, e As EventArgs)

      With _cfg.Fields
         Dim screenResult As ScreenResult = App.MainForm.OpenDialog(GetType(TaxProperty.Editor.Configuration), New TaxProperty.Editor.SpawnParameters With {.TaxReturnID = _cfg.Fields.TaxReturnID})
         ' A full refresh happens only when this screen has no unsaved edits; with unsaved edits
         ' nothing is reloaded, so those edits stay on screen.
         If Not _cfg.DataBinder.IsDirty Then
            ' A cancelled dialog still triggers the refresh when it reports a row version
            ' validation.
            If screenResult.Result <> DialogResult.Cancel _
            OrElse screenResult.HasRowVersionValidation Then
               _cfg.Refresh()
            End If
         End If
      End With

   End Sub

#End Region

#Region " Standard Screen Methods"

   ''' <summary>
   ''' Each handled key returns at once, so only the first matching branch runs for a key press.
   ''' </summary>
   Public Sub KeyDown(e As KeyEventArgs)

      Try
         With _cfg

            ' KeyDown Event
            ' =============
            ' Check which key is pressed, with an optional Modifer key (Alt, Ctrl, Shift).

            'F7 - Next Control
            If e.KeyCode = Keys.F7 Then
               _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
               Return
            End If

            'F8 - Previous Control
            If e.KeyCode = Keys.F8 Then
               _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
               Return
            End If

            'F12
            If e.KeyCode = Keys.F12 Then
               _cfg.Fields.MainSaveButton.Highlight()
               Return
            End If

            'Alt+S
            If e.Alt And e.KeyCode = Keys.S Then
               ' Alt+S and Alt+C act like clicking their buttons only when that button's current
               ' permission is Available; otherwise the key is swallowed and nothing happens.
               If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Available Then
                  .Fields.MainSaveButton.Select()
                  .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
               End If
               Return
            End If

            'F11
            If e.KeyCode = Keys.F11 Then
               _cfg.Fields.MainCancelButton.Highlight()
               Return
            End If

            'Alt+C
            If e.Alt And e.KeyCode = Keys.C Then
               If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Available Then
                  .Fields.MainCancelButton.Select()
                  .BusinessLogic.CancelButton_Click(Nothing, Nothing)
               End If
               Return
            End If
         End With

      Catch ex As ScreenDataException
         _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText,
                               ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_PropertyIncome\TaxReturn_PropertyIncome.Editor\BusinessLogic.vb", "KeyDown")

      Catch ex As Exception
         _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_PropertyIncome\TaxReturn_PropertyIncome.Editor\BusinessLogic.vb", "KeyDown")

      Finally
         ' Runs after every path, so a screen already flagged to abort is escalated here even if
         ' this call threw nothing.
         If _cfg.IsAbortAndClose Then
            MainForm.ScreenCriticalError(_cfg)
         End If

      End Try


   End Sub

#End Region

#Region " Grid Methods"

   ''' <summary>
   ''' The grid is initialised once, and its state permissions are computed before any reload
   ''' decides whether its data is stale.
   ''' </summary>
   Public Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)

      If Not _cfg.Fields.Grid.IsInitialised Then
         _cfg.Fields.Grid.Initialise()
      End If

      _cfg.BusinessLogic.RefreshState_Grid()

      ' The data is reloaded when the screen is not yet initialised, when the grid has unsaved
      ' changes, or when Grid_DATA reports invalid.
      If Not _cfg.IsInitialised _
      OrElse _cfg.Fields.Grid.IsDirty _
      OrElse Not Grid_DATA.IsValid() Then
         _cfg.DataBinder.Refresh_Grid()
         ' Only a reload sets the dependency permission to Available; when no reload happens it
         ' keeps its previous value.
         _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Available
      End If

   End Sub

   ''' <summary>
   ''' Uses a local State rather than _currentState, so calling this does not change what
   ''' CurrentState returns.
   ''' </summary>
   Public Sub RefreshState_Grid()

      Try
         With _cfg.Fields

            Dim state As State = Me.GetState()

            ' Clearing first means the grid is visible again once neither hiding rule holds;
            ' either rule alone hides it.
            .Grid.ControlPermissions.ResetState()

            'STATE DEPENDENT STUFF FOLLOWS HERE
            If state.HasNoTaxProperty Then
               .Grid.ControlPermissions.StatePermissionType = PermissionType.Invisible
            End If

            If state.PropertyIncomeYNAnswerID_IsNo Then
               .Grid.ControlPermissions.StatePermissionType = PermissionType.Invisible
            End If

         End With

      Catch ex As ScreenDataException
         _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText,
                               ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_PropertyIncome\TaxReturn_PropertyIncome.Editor\BusinessLogic.vb", "RefreshState_Grid")

      Catch ex As Exception
         _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_PropertyIncome\TaxReturn_PropertyIncome.Editor\BusinessLogic.vb", "RefreshState_Grid")

      Finally
         If _cfg.IsAbortAndClose Then
            MainForm.ScreenCriticalError(_cfg)
         End If

      End Try

   End Sub

   ''' <summary>
   ''' Only the edit button name is handled; any other button name falls through and does nothing.
   ''' </summary>
   Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

      With _cfg.Fields
         Select Case buttonName
            Case "GRID_EDITTAXPROPERTYBUTTON"
               ' Rows without a TaxPropertyID, for example empty rows, open no dialog.
               If row.Value(Fields.Grid_Columns.TaxPropertyID) IsNot Nothing Then
                  Dim screenResult As ScreenResult = App.MainForm.OpenDialog(GetType(TaxProperty.Editor.Configuration), New TaxProperty.Editor.SpawnParameters With {.TaxPropertyID = row.Value(Fields.Grid_Columns.TaxPropertyID)})
                  ' With unsaved answers only the grid is reloaded, so they are kept.
                  If screenResult.Result <> DialogResult.Cancel _
                  OrElse screenResult.HasRowVersionValidation Then
                     If _cfg.DataBinder.IsDirty Then _cfg.DataBinder.Refresh_Grid() Else _cfg.Refresh()
                  End If
               End If
         End Select
      End With
   End Sub

   ''' <summary>
   ''' A double-click acts as the edit button through Grid_ButtonClick, so it follows the same
   ''' dialog and refresh path.
   ''' </summary>
   Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)

      With _cfg.Fields
         ' The double-click is allowed when the edit button is Available, or when it is Restricted
         ' but is neither a data action nor modal.
         If Fields.Grid_Columns.EditTaxPropertyButton.ControlPermissions.CurrentPermissionType = PermissionType.Available _
         OrElse (Fields.Grid_Columns.EditTaxPropertyButton.ControlPermissions.CurrentPermissionType = PermissionType.Restricted _
         AndAlso Not Fields.Grid_Columns.EditTaxPropertyButton.IsDataAction _
         AndAlso Not Fields.Grid_Columns.EditTaxPropertyButton.ControlPermissions.IsModal) Then
            Me.Grid_ButtonClick(sender, "GRID_EDITTAXPROPERTYBUTTON", row)
         End If
      End With

   End Sub

#End Region

#Region " Data / Screen / Control Handling "

   Public Sub PropertyIncomeYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

      Try
         With _cfg.Fields
            ' The dirty flag must be set before the permission refresh, because that method
            ' compares it with the last value it saw.
            _cfg.DataBinder.IsDirty = True

            ' With UserInteractionType.None the combo box keeps its modal permission, while the
            ' add button and the grid edit button are still updated.
            Me.Main_RefreshControlPermissions(UserInteractionType.None)
            Me.RefreshState()

         End With

      Catch ex As ScreenDataException
         _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText,
                               ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_PropertyIncome\TaxReturn_PropertyIncome.Editor\BusinessLogic.vb", "PropertyIncomeYNAnswerIDComboBox_SelectedValueChanged")

      Catch ex As Exception
         _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_PropertyIncome\TaxReturn_PropertyIncome.Editor\BusinessLogic.vb", "PropertyIncomeYNAnswerIDComboBox_SelectedValueChanged")

      Finally
         If _cfg.IsAbortAndClose Then
            MainForm.ScreenCriticalError(_cfg)
         End If

      End Try

   End Sub

#End Region

#Region " Main Permission Methods"

   ''' <summary>
   ''' Combines the dirty flag with the interaction type to set the modal permissions of the main
   ''' controls and the grid edit button.
   ''' </summary>
   Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

      With _cfg.Fields

         ' Standard Edit Screen Control Permissions
         ' ========================================
         ' This is based on the state of the IsDirty flag.
         ' If the IsDirty flag changes, then refresh the main controls

         ' Only refresh the modal permissions if the IsDirty flag has changed
         Static IsDirtyRead As Boolean
         ' IsDirtyRead is a Static local, so it keeps its value between calls on the same instance
         ' and starts as False; the first call on a clean screen therefore skips the modal block.
         Dim IsDirty As Boolean = _cfg.DataBinder.IsDirty
         Dim IsASOLAvailableRead As Boolean = True
         If IsDirty <> IsDirtyRead Then
            IsDirtyRead = IsDirty

            Dim modalPermissionType As PermissionType
            Dim modalDeletePermissionType As PermissionType

            ' Example: when the dirty flag goes from False to True, the add button becomes
            ' Invisible and the grid edit button becomes Restricted; when it goes back, both
            ' become Available.
            If IsDirty Then
               ' Screen is in Update/Insert mode
               modalPermissionType = PermissionType.Restricted
               modalDeletePermissionType = PermissionType.Invisible
            Else
               ' Screen is in Select/Read mode
               modalPermissionType = PermissionType.Available
               modalDeletePermissionType = PermissionType.Available
            End If

            ' Only ModalClick and General change the combo box's modal permission; None leaves it
            ' as it was.
            Select Case userInteractionType
               Case UserInteractionType.ModalClick
                  .PropertyIncomeYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = modalPermissionType
               Case UserInteractionType.None
               Case UserInteractionType.General
                  .PropertyIncomeYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = modalPermissionType
            End Select
            .Main_AddTaxPropertyButton.ControlPermissions.ModalPermissionType = modalDeletePermissionType
            Fields.Grid_Columns.EditTaxPropertyButton.ControlPermissions.ModalPermissionType = modalPermissionType
         End If


         ' The Save command is available because:
         '   - the IsDirty flag has been set to True (validation is carried out elsewhere)
         If IsDirty AndAlso IsASOLAvailableRead Then
            ' Save is shown only while there are unsaved changes.
            .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Available
         Else
            .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible
         End If

         ' Toggle cancel button
         If Not IsDirty Then
            ' When the screen is clean the caption returns to its default; when it is dirty it
            ' becomes "&Cancel", whose mnemonic matches the Alt+C handling in KeyDown.
            .MainCancelButton.ResetCaption()
         Else
            .MainCancelButton.Caption = "&Cancel"
         End If
         .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Available

         ' The grid applies its combined permissions here, and RefreshState_Grid's state
         ' permissions take effect through this call.
         .Grid.ApplyPermissionType()

      End With

   End Sub


#End Region

#Region " Code below this line will be retained during a GEN "

   ''' <summary>
   ''' Builds a State from the current field values; the callers only read its HasNoTaxProperty,
   ''' PropertyIncomeYNAnswerID_IsNo, IsNotValidNationality and TaxReturnStatusID_IsFinal flags.
   ''' </summary>
   Protected Function GetState() As State

      With _cfg.Fields
         ' The fifth argument is true when no answer is selected, so an unanswered combo box is
         ' treated like a No. OrElse short-circuits, so the selected data row is read only when a
         ' value exists.
         Return New State(Not .TaxReturnID.HasValue,
                          .TaxReturnID.HasValue,
                          GeneralHelpers.ExactMatch(.HasTaxProperty, False),
                          GeneralHelpers.ExactMatch(.IsNotValidNationality, True),
                          Not .PropertyIncomeYNAnswerIDComboBox.SelectedValue.HasValue _
                          OrElse GeneralHelpers.ExactMatch(.PropertyIncomeYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.YNAnswer.Fields.ISNO), True),
                          GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True)
                          )
      End With

   End Function

   ''' <summary>
   ''' Recomputes _currentState and the state permissions of the combo box, the add button and the
   ''' save button. Each control is reset, then narrowed by the rules, then applied.
   ''' </summary>
   Public Sub RefreshState()

      Try
         With _cfg.Fields

            ' Taken before the resets so that every rule below reads one consistent snapshot.
            _currentState = Me.GetState()

            ' ***** RESET STATES SECTION *****
            .MainSaveButton.ControlPermissions.ResetState()
            .PropertyIncomeYNAnswerIDComboBox.ControlPermissions.ResetState()
            .Main_AddTaxPropertyButton.ControlPermissions.ResetState()

            ' ***** CONTROL LEVEL *****

            ' Business Rules

            If _currentState.IsNotValidNationality Then
               ' Several rules may set the same control; each sets the same value, so a control is
               ' restricted or hidden when any one of its rules holds.
               .PropertyIncomeYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Restricted
            End If

            If _currentState.TaxReturnStatusID_IsFinal Then
               .PropertyIncomeYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Restricted
            End If

            If _currentState.IsNotValidNationality Then
               .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.Restricted
            End If

            If _currentState.TaxReturnStatusID_IsFinal Then
               .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.Restricted
            End If

            ' The add button is hidden for an invalid nationality, a No answer, or a final return,
            ' while the combo box and the save button are only restricted.
            If _currentState.IsNotValidNationality Then
               .Main_AddTaxPropertyButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
            End If

            If _currentState.PropertyIncomeYNAnswerID_IsNo Then
               .Main_AddTaxPropertyButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
            End If

            If _currentState.TaxReturnStatusID_IsFinal Then
               .Main_AddTaxPropertyButton.ControlPermissions.StatePermissionType = PermissionType.Invisible
            End If

            ' Now set the permissions according to the state
            .PropertyIncomeYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            ' Nothing takes effect until these Apply calls run, so any new rule must come before
            ' them.
            .Main_AddTaxPropertyButton.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()

         End With

      Catch ex As ScreenDataException
         _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText,
                               ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_PropertyIncome\TaxReturn_PropertyIncome.Editor\BusinessLogic.vb", "RefreshState")

      Catch ex As Exception
         _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_PropertyIncome\TaxReturn_PropertyIncome.Editor\BusinessLogic.vb", "RefreshState")

      Finally
         If _cfg.IsAbortAndClose Then
            MainForm.ScreenCriticalError(_cfg)
         End If

      End Try


   End Sub


   ''' <summary>
   ''' Saving proceeds only when the save button is Available and the binder pre-save returns True;
   ''' either failing leaves the screen unchanged.
   ''' </summary>
   Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
      Dim validateSuccess As Boolean = True

      With _cfg.Fields
         If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Available Then
            If _cfg.DataBinder.Main_PreSave() Then
               Try
                  ' A failed or throwing custom pre-save stops the save. A failed result shows a
                  ' message only when it carries one; an exception is shown.
                  _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)

                  If _cfg.CustomMethodResult.Success = False Then
                     If _cfg.CustomMethodResult.HasMessage Then
                        MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                     End If
                     Exit Sub
                  End If

               Catch ex As Exception
                  MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_PropertyIncome\TaxReturn_PropertyIncome.Editor\BusinessLogic.vb", "MainSaveButton_Click")
                  MessageBoxHelper.ShowOK(String.Format("{0} performing the pre save action:{1}{2}{3}", "An error occurred while", vbCrLf, vbCrLf, ex.Message), False)
                  Exit Sub

               End Try

               ' The binder save runs only after both pre-save stages have succeeded.
               Dim saveSuccess As Boolean = _cfg.DataBinder.Main_Save()

               If saveSuccess And validateSuccess Then
                  ' With close-on-save the dialog result is set to OK; otherwise, unless
                  ' reset-on-save is set, the screen reinitialises and reloads.
                  If _cfg.IsCloseOnSave Then
                     _cfg.DialogForm.DialogResult = DialogResult.OK
                  Else
                     If Not _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        ' The spawn parameters take the current TaxReturnID, so the reload after
                        ' saving loads the return held in that field.
                        _cfg.SpawnParameters.TaxReturnID = .TaxReturnID
                        _cfg.Refresh()
                     End If
                  End If
               End If

               ' Reset-on-save reloads after initialisation is cleared, and this runs even when
               ' close-on-save has already set the OK result.
               If saveSuccess And validateSuccess Then
                  If _cfg.IsResetOnSave Then
                     _cfg.IsInitialised = False
                     _cfg.Refresh()
                  End If
               End If
            End If
         End If
      End With

   End Sub

   ''' <summary>
   ''' Closes with a Cancel result without checking for unsaved changes; KeyDown checks the button
   ''' permission before calling it.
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
