Option Infer Off
Option Explicit On
Imports TELRAREL.Common
Imports TELRAREL.Common.Constants
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.DAL.Adapter

Namespace TaxReturn_NonUSInterest.Editor

  Public Class BusinessLogic

#Region "Parent Members/Methods/Properties..."

    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

#End Region

#Region "Control Events..."

    Public Sub MAIN_ADDTAXINTEREST_NONUSBUTTON_Click(sender As Object, e As EventArgs)


      With _cfg.Fields
        Dim dialogScreenResult As ScreenResult = App.MainForm.OpenDialog(GetType(TaxInterest_NonUS.Editor.Configuration), New TaxInterest_NonUS.Editor.SpawnParameters With {.TaxReturnID = _cfg.Fields.TaxReturnID})
        ' The list is reloaded only when this screen has no unsaved changes. A cancelled dialog
        ' still triggers a reload when it reported a row version validation, because the stored
        ' data may have moved on.
        If Not _cfg.DataBinder.IsDirty Then
          If dialogScreenResult.Result <> Windows.Forms.DialogResult.Cancel OrElse dialogScreenResult.HasRowVersionValidation Then
            _cfg.Refresh()
          End If
        End If
      End With

    End Sub

    Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
      Try
        With _cfg
          ' F7 moves focus backwards, F8 forwards.
          If e.KeyCode = Keys.F7 Then
            _cfg.SelectNextControl(DirectCast(_cfg.Screen.ActiveControl, Control), False)
          ElseIf e.KeyCode = Keys.F8 Then
            _cfg.SelectNextControl(DirectCast(_cfg.Screen.ActiveControl, Control), True)
          ElseIf e.KeyCode = Keys.F12 Then
            _cfg.Fields.MainSaveButton.Highlight()
          ElseIf e.Alt And e.KeyCode = Keys.S Then
            ' Alt+S saves only when Save allows update. Focus moves to the button first, as a
            ' mouse click would.
            If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.AllowUpdate Then
              _cfg.Fields.MainSaveButton.Select()
              _cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
            End If
          ElseIf e.KeyCode = Keys.F11 Then
            _cfg.Fields.MainCancelButton.Highlight()
          ElseIf e.Alt And e.KeyCode = Keys.C Then
            If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.AllowUpdate Then
              _cfg.Fields.MainCancelButton.Select()
              _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If
          End If

        End With
      Catch dataEx As Structures.ScreenDataException
        _cfg.SetAbortAndClose(dataEx, dataEx.Message, dataEx.ParameterText, dataEx.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        ' Runs after either catch, so a critical error is reported once whichever exception
        ' occurred.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

#End Region

#Region " Grid Refresh Events... "

    'Grids

    Public Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)

      'We can only execute this if we are initialised and when our data is available & valid
      If Not _cfg.Fields.Grid.IsInitialised Then
        _cfg.Fields.Grid.Initialise()
      End If

      'Take care of any data specific states that need to be reset, ie perform them BEFORE the isDirty reset
      _cfg.BusinessLogic.RefreshState_Grid()

      ' In summary, we will refresh the data/resort if...
      '     - the grid is initialised !!!
      '     AND 
      '         - IsDirty is set
      '         - OR the grid is not yet fully populated & valid       (a simple check for "MF.ROWVERSION IS NULL" will suffice)
      If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
        _cfg.DataBinder.Refresh_Grid()
        _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.AllowUpdate
      End If
    End Sub

    Public Sub RefreshState_Grid()
      Try
        With _cfg.Fields
          Dim currentState As State = GetState()

          'Grid
          .Grid.ControlPermissions.ResetState()
          ' When the return has no non-US interest, the grid is hidden after its state reset.
          If currentState.HasNoTaxInterest_NonUS Then .Grid.ControlPermissions.StatePermissionType = PermissionType.Hidden

        End With
      Catch dataEx As Structures.ScreenDataException
        _cfg.SetAbortAndClose(dataEx, dataEx.Message, dataEx.ParameterText, dataEx.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As Grids.GridRow)
      With _cfg.Fields
        'We cannot simply case the sender to grid - due to side-effects from teh scrollbar ar the grid container level

        Select Case buttonName
          Case "GRID_EDITTAXINTEREST_NONUSBUTTON"
            ' Rows without a TaxInterestID are ignored, so no dialog opens for them.
            If row.Value(Fields.Grid_Columns.TaxInterestID) IsNot Nothing Then
              Dim dialogScreenResult As ScreenResult = App.MainForm.OpenDialog(GetType(TaxInterest_NonUS.Editor.Configuration), New TaxInterest_NonUS.Editor.SpawnParameters With {.TaxInterestID = DirectCast(row.Value(Fields.Grid_Columns.TaxInterestID), Integer?)})
              ' With unsaved answers only the grid is reloaded, so they are kept.
              If dialogScreenResult.Result <> Windows.Forms.DialogResult.Cancel OrElse dialogScreenResult.HasRowVersionValidation Then
                If _cfg.DataBinder.IsDirty Then _cfg.DataBinder.Refresh_Grid() Else _cfg.Refresh()
              End If
            End If

        End Select
      End With
    End Sub


    Friend Sub Grid_RowDoubleClick(sender As Object, row As Grids.GridRow)
      With _cfg.Fields
        ' AndAlso binds tighter than OrElse: the row opens the edit dialog when the edit button
        ' allows update, or when it allows read and is neither a data action nor modal.
        If Fields.Grid_Columns.EditTaxInterest_NonUSButton.ControlPermissions.CurrentPermissionType = PermissionType.AllowUpdate OrElse Fields.Grid_Columns.EditTaxInterest_NonUSButton.ControlPermissions.CurrentPermissionType = PermissionType.AllowRead AndAlso Not Fields.Grid_Columns.EditTaxInterest_NonUSButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditTaxInterest_NonUSButton.ControlPermissions.IsModal Then
          Grid_ButtonClick(sender, "GRID_EDITTAXINTEREST_NONUSBUTTON", row)
        End If
      End With
    End Sub

#End Region

#Region " Control changed/Action Methods "

    Public Sub NonUSInterestYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          ' Any change of answer marks the screen dirty. Modal permissions are updated first and
          ' state permissions last, so the state restrictions are applied on top.
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.None)
          RefreshState()
        End With
      Catch dataEx As Structures.ScreenDataException
        _cfg.SetAbortAndClose(dataEx, dataEx.Message, dataEx.ParameterText, dataEx.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

#End Region

#Region " Screen Management Methods "
    'Used to store the boolean value that specifies weather the User Interface has anu dirty date
    Dim screenChanged As Boolean

    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
      With _cfg.Fields
        'Go through all the controls and enable the correct modal permissions
        Dim dataIsDirty As Boolean = _cfg.DataBinder.IsDirty
        'Default saveButtonPermission must always be set to false unless 
        'Form is dirty or the controlInteraction is from control DataEntry from user
        Dim saveButtonPermission As Boolean = True
        'If the State of the form has change as a result od Dirtymessage 
        'Then we need to set controls ModalPermissonTypes again.
        If dataIsDirty <> screenChanged Then
          ' Modal permissions are recomputed only when the dirty flag flips, and screenChanged
          ' remembers its last value. Repeat calls with the same dirty state skip this block and
          ' only refresh Save, Cancel and the grid.
          screenChanged = dataIsDirty
          Dim controlPermissionType As PermissionType
          Dim buttonAddPermission As PermissionType
          If dataIsDirty Then
            controlPermissionType = PermissionType.AllowRead
            buttonAddPermission = PermissionType.Hidden
          Else
            controlPermissionType = PermissionType.AllowUpdate
            buttonAddPermission = PermissionType.AllowUpdate
          End If
          ' Select Case True runs the first case that matches. For None, the combo box keeps its
          ' current modal permission, but the add and edit buttons below are still switched.
          Select Case True
            Case userInteractionType = UserInteractionType.Control
              'The Only time the switch should change the Screens ModalPermissionType 
              'Is when UserInteractionType is a Control a DataEntry or a  Control level Grid Select 
              'Screen always becomes writable for update when the above select actionthen becomes read only if any value is changed by a control.
              'userInteractionType Control here refers to Control level actions which may automatically cause controls to be updated
              'and	userInteraction Type Datasilo level Actions  which are handled seperately
              'And the may also make the screen dirty This is exlusively unde the popovers
              .NonUSInterestYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = controlPermissionType
            Case userInteractionType = UserInteractionType.None
              'Disable the controls on the screens UI when a dirty message happens
              'unless the user's  DataEntry was linked to a grid select event
            Case userInteractionType = UserInteractionType.Data
              .NonUSInterestYNAnswerIDComboBox.ControlPermissions.ModalPermissionType = controlPermissionType
          End Select
          ' While there are unsaved changes the add button is hidden and the edit column drops to
          ' read-only, so no entry dialog opens for update on top of pending edits.
          .Main_AddTaxInterest_NonUSButton.ControlPermissions.ModalPermissionType = buttonAddPermission
          Fields.Grid_Columns.EditTaxInterest_NonUSButton.ControlPermissions.ModalPermissionType = controlPermissionType
        End If

        '      ********************SET BUTTON PERMISSIONS************************ 
        '          SAVE And CANCEL
        If dataIsDirty AndAlso saveButtonPermission Then
          ' saveButtonPermission is always True here, so Save shows exactly when the data is
          ' dirty.
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.AllowUpdate
        Else
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
        End If
        ' The cancel button stays enabled. Its caption reads "&Cancel" only while changes are
        ' pending.
        If dataIsDirty = False Then
          .MainCancelButton.ResetCaption()
        Else
          .MainCancelButton.Caption = "&Cancel"
        End If
        .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.AllowUpdate

        'Apply the permsssions to the grid
        .Grid.ApplyPermissionType()
      End With
    End Sub

    'The following records and functions use state variables to define common situations in an object oriented listing of conditions

    Private _currentState As State
    Friend ReadOnly Property CurrentState As State
      Get
        Return _currentState
      End Get
    End Property

    'Create Get State function in your class
    Protected Function GetState() As State
      With _cfg.Fields

        'Define your boolean comparisons / logic under the with statement
        Dim isNewTaxReturn As Boolean = Not .TaxReturnID.HasValue
        Dim isExistingTaxReturn As Boolean = .TaxReturnID.HasValue
        Dim newTaxReturn_IsFinal As Boolean = GeneralHelpers.ExactMatch(.HasTaxInterest_NonUS, False)
        Dim isNotValidNationality As Boolean = GeneralHelpers.ExactMatch(.IsNotValidNationality, True)
        ' This is true when no answer is selected or the selected row's ISYES is not True. OrElse
        ' keeps SelectedDataRow from being read when nothing is selected.
        Dim nonUSInterestYNAnswerID_IsNotYes As Boolean = Not .NonUSInterestYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not GeneralHelpers.ExactMatch(.NonUSInterestYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True)
        Dim taxReturnStatusID_IsFinal As Boolean = GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True)

        'Return the object
        Return New State(isNewTaxReturn, isExistingTaxReturn, newTaxReturn_IsFinal, isNotValidNationality, nonUSInterestYNAnswerID_IsNotYes, taxReturnStatusID_IsFinal)
      End With
    End Function

    Public Sub RefreshState()

      Try
        With _cfg.Fields

          ' The state is captured before the resets. Each rule below only applies a narrower
          ' permission, and rules aimed at the same control set the same value, so their order
          ' does not matter.
          Me._currentState = GetState()

          'Reset all states first (usually)
          .MainSaveButton.ControlPermissions.ResetState()
          .NonUSInterestYNAnswerIDComboBox.ControlPermissions.ResetState()

          .Main_AddTaxInterest_NonUSButton.ControlPermissions.ResetState()

          'State Specific FP's for the NonUSInterestYNAnswerIDComboBox
          If _currentState.IsNotValidNationality Then .NonUSInterestYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.AllowRead
          If _currentState.TaxReturnStatusID_IsFinal Then .NonUSInterestYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.AllowRead

          'State Specific FP's for the MainSaveButton
          If _currentState.IsNotValidNationality Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.AllowRead
          If _currentState.TaxReturnStatusID_IsFinal Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.AllowRead

          If _currentState.IsNotValidNationality Then .Main_AddTaxInterest_NonUSButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
          ' The add button is hidden unless the answer is yes, as well as for an invalid
          ' nationality or a final return.
          If _currentState.NonUSInterestYNAnswerID_IsNotYes Then .Main_AddTaxInterest_NonUSButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
          If _currentState.TaxReturnStatusID_IsFinal Then .Main_AddTaxInterest_NonUSButton.ControlPermissions.StatePermissionType = PermissionType.Hidden

          'Apply state permissions
          .NonUSInterestYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
          .Main_AddTaxInterest_NonUSButton.ControlPermissions.ApplyPermissionType()
          .MainSaveButton.ControlPermissions.ApplyPermissionType()

        End With
      Catch dataEx As Structures.ScreenDataException
        _cfg.SetAbortAndClose(dataEx, dataEx.Message, dataEx.ParameterText, dataEx.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

#End Region

#Region "Save Operation"

    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
      Dim postSave As Boolean = True
      With _cfg.Fields
        ' Main_PreSave runs only when Save currently allows update.
        If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.AllowUpdate AndAlso _cfg.DataBinder.Main_PreSave() Then

          'Run Any CustomMethods...
          Try
            'Run Any CustomMethods...
            _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
            If Not _cfg.CustomMethodResult.Success Then
              If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
              ' A failed custom pre-save stops the save and leaves the data dirty. A message is
              ' shown only if one was supplied.
              Exit Sub
            End If
          Catch ex As Exception
            MainForm.LogCustomMethodException(ex)
            MessageBoxHelper.ShowOK(String.Format("{0} performing the pre save action:{1}{2}{3}", "An error occurred while", vbCrLf, vbCrLf, ex.Message), False)
            ' An exception from a custom method is logged and the save is abandoned.
            Exit Sub
          End Try

          Dim SaveOK As Boolean = _cfg.DataBinder.Main_Save()

          ' postSave is always True here, so this depends only on SaveOK.
          If SaveOK And postSave Then
            ' if we have pressed "Save" within a dialog, we want to close with a OK
            If _cfg.IsCloseOnSave Then
              _cfg.DialogForm.DialogResult = DialogResult.OK
            Else
              If Not _cfg.IsResetOnSave Then
                _cfg.IsInitialised = False
                ' The current TaxReturnID is copied into the spawn parameters so the
                ' re-initialised screen reloads that return.
                _cfg.SpawnParameters.TaxReturnID = .TaxReturnID
                _cfg.Refresh()
              End If
            End If
          End If

          ' check wether we should initialise and refresh here (focus issues)
          If SaveOK And postSave AndAlso _cfg.IsResetOnSave Then
            _cfg.IsInitialised = False
            _cfg.Refresh()
          End If

        End If
      End With
    End Sub

#End Region

#Region "Cancel Operations"

    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        ' Cancel always closes the dialog with DialogResult.Cancel, and pending changes are not
        ' saved.
        _cfg.DialogForm.DialogResult = DialogResult.Cancel
        _cfg.DialogForm.Close()
      End With
    End Sub

#End Region

  End Class

End Namespace
