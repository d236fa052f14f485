Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxReturn_MaritalStatus.Editor
  ''' <summary>
  ''' Event logic for the marital-status editor. Any edit marks the binder dirty and refreshes Save
  ''' and Cancel. Combos that gate other fields also clear their dependents and recompute which
  ''' fields are locked from the return's state and version.
  ''' </summary>
  Public Class BusinessLogic
    ''' <summary>
    ''' Shared screen configuration supplied at construction. Every member reaches the fields, the
    ''' data binder, the custom methods, the dialog form and the abort flags through this one
    ''' reference. The constructor stores it without checking it, so it must be set before any
    ''' handler runs.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Last State produced by GetState. Only RefreshState assigns it, and the lock rules there read
    ''' this cached value instead of calling GetState again, so each refresh evaluates the field
    ''' values once. Until the first RefreshState it holds the type's default value.
    ''' </summary>
    Private _currentState As State

    ''' <summary>
    ''' This class sets no lock and no Save or Cancel permission when it is built. Locks appear only
    ''' once RefreshState runs, and Save and Cancel permissions only once
    ''' Main_RefreshControlPermissions runs.
    ''' </summary>
    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' Holds the State built by the most recent RefreshState. If GetState throws, the previous
    ''' value stays in place.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State
      Get
        ' Returns the cached value without recomputing it. After a text or date edit, which does
        ' not call RefreshState, it still reflects the values at the last refresh. That still
        ' matches the live fields, because GetState reads none of those values.
        Return _currentState
      End Get
    End Property

#Region "Control Events"

#Region "Main"

#Region "Button"

    ''' <summary>
    ''' Any message from the custom method is shown only when it has one. An exception is logged and
    ''' swallowed, so this button never closes the screen the way the other handlers do on error.
    ''' </summary>
    Public Sub Main_ClearProformaSpouseInfoButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
      Dim f = _cfg.Fields
      Try
        ' The result is stored on the shared configuration and replaces whatever an earlier custom
        ' call, such as Main_PreSave, left there. This handler neither marks the binder dirty nor
        ' calls RefreshState, so any change to locks or to Save must come from what the custom
        ' method itself does.
        _cfg.CustomMethodResult = _cfg.CustomMethods.Main_ClearProformaSpouseInfoButton_Click(sender, e)
        ' A result without a message shows no dialog, so here a silent success and a silent
        ' failure look the same to the user.
        If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
      Catch ex As Exception
        ' The path and the handler name are passed as text labels for the logged entry. Renaming
        ' the method does not update this string.
        MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_MaritalStatus\TaxReturn_MaritalStatus.Editor\BusinessLogic.vb", "Main_ClearProformaSpouseInfoButton_Click")
      End Try
    End Sub

#End Region

    ''' <summary>
    ''' Handles the screen's shortcut keys. F7 and F8 move focus, and F12 and F11 only highlight
    ''' Save and Cancel, while Alt+S and Alt+C actually run them. The ElseIf chain means one key
    ''' event triggers at most one action, and a key not listed does nothing.
    ''' </summary>
    Public Sub KeyDown(ByVal e As KeyEventArgs)
      ' Unlike the field handlers, this Try also wraps the save and cancel calls that the
      ' shortcuts trigger, so their exceptions end up in the catches below.
      Try
        With _cfg
          ' F7 passes False and F8 passes True as the second argument, so they move focus in
          ' opposite directions from the active control.
          If e.KeyCode = Keys.F7 Then
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
          ElseIf e.KeyCode = Keys.F8 Then
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
          ElseIf e.KeyCode = Keys.F12 Then
            ' F12 only calls Highlight on Save. Unlike Alt+S, it neither checks the permission nor
            ' saves anything.
            _cfg.Fields.MainSaveButton.Highlight()
          ElseIf e.Alt And e.KeyCode = Keys.S Then
            ' VB's = binds tighter than And, so the test above reads as e.Alt And (KeyCode = S).
            ' Save runs only when its current permission is AllowUpdate. MainSaveButton_Click
            ' checks the same permission again as its first gate.
            If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.AllowUpdate Then
              ' Focus moves to the button before the click logic runs, taking it off the field
              ' being edited, just as a real mouse click would.
              .Fields.MainSaveButton.Select()
              ' The click is raised through the configuration's BusinessLogic reference with
              ' Nothing for sender and e. That is what the custom Main_PreSave receives on this
              ' path.
              .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
            End If
          ElseIf e.KeyCode = Keys.F11 Then
            ' F11 likewise only highlights Cancel, without checking permission or closing.
            _cfg.Fields.MainCancelButton.Highlight()
          ElseIf e.Alt And e.KeyCode = Keys.C Then
            ' No rule in RefreshState resets or locks Cancel, so only its own permission object
            ' decides this test.
            If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.AllowUpdate Then
              .Fields.MainCancelButton.Select()
              ' Alt+C closes the dialog through CancelButton_Click, which does not ask about
              ' unsaved edits. The ampersand in the dirty caption that
              ' Main_RefreshControlPermissions sets marks the same letter C.
              .BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If
          End If
        End With
      Catch ex As ScreenDataException
        ' A ScreenDataException carries its own parameter text and user message into the abort.
        ' Any other exception aborts with the exception alone.
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        ' Any other failure, including one thrown by the save or cancel call that a shortcut
        ' invoked, flags the abort with the exception alone.
        _cfg.SetAbortAndClose(ex)
      Finally
        ' The critical-error path runs only if an abort was flagged, so a handled run leaves the
        ' screen open.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

#Region "Text Boxes"

    ''' <summary>
    ''' Text and date handlers only mark the screen dirty and refresh Save and Cancel. They skip
    ''' RefreshState because GetState reads none of these values, so typing never changes which
    ''' fields are locked.
    ''' </summary>
    Public Sub CompositeSpouseSocialSecurityNoTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
      ' Every text and date handler uses this same Try: set dirty, refresh the Save and Cancel
      ' modal permissions, and route any exception to SetAbortAndClose. The SSN box itself is
      ' locked by invalid nationality, a proforma non-placeholder number, a non-married status or
      ' a final return, and the marital-status handler empties it on any status change.
      Try
        Dim f = _cfg.Fields
        ' The flag is set before the permission refresh because Main_RefreshControlPermissions
        ' reads IsDirty to decide whether Save opens and which Cancel caption to show.
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.ValueChangedByDataBindingInitiated)
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    ''' <summary>
    ''' The marital-status handler clears this box on every status change. Through
    ''' MaritalStatusID_IsNotOther it opens only when the selected status row is flagged Other, and
    ''' never on a proforma or final return.
    ''' </summary>
    Public Sub MaritalStatusTextTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
      Try
        Dim f = _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.ValueChangedByDataBindingInitiated)
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub


    ''' <summary>
    ''' Email opens only when include-spouse is Yes and the version is not 1, on top of the
    ''' married-status, nationality and final-return locks. Unlike the name boxes, it has no
    ''' proforma lock.
    ''' </summary>
    Public Sub SpouseEmailAddressTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
      Try
        Dim f = _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.ValueChangedByDataBindingInitiated)
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    ''' <summary>
    ''' First name is locked on a proforma marital status, unlike email and occupation. It has no
    ''' include-spouse lock, so a married spouse's name stays editable whatever the include-spouse
    ''' answer is.
    ''' </summary>
    Public Sub SpouseFirstNameTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
      Try
        Dim f = _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.ValueChangedByDataBindingInitiated)
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    ''' <summary>
    ''' Last name carries the same four locks as first and middle name, so the three open and close
    ''' together.
    ''' </summary>
    Public Sub SpouseLastNameTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
      Try
        Dim f = _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.ValueChangedByDataBindingInitiated)
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    ''' <summary>
    ''' Middle name shares the name locks. The marital-status handler clears it together with the
    ''' other spouse details.
    ''' </summary>
    Public Sub SpouseMiddleNameTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
      Try
        Dim f = _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.ValueChangedByDataBindingInitiated)
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub


    ''' <summary>
    ''' Occupation follows the email rules, including the version 1 lock, so nothing can be typed
    ''' into it on a version 1 return.
    ''' </summary>
    Public Sub SpouseOccupationTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
      Try
        Dim f = _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.ValueChangedByDataBindingInitiated)
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    ''' <summary>
    ''' Every visa-type change empties this box. It opens only for a visa type flagged Other with
    ''' include-spouse Yes, and it has no version or marital-status lock of its own.
    ''' </summary>
    Public Sub SpouseVisaTypeTextTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
      Try
        Dim f = _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.ValueChangedByDataBindingInitiated)
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

#End Region

#Region "Dates"

    ''' <summary>
    ''' Birth date needs include-spouse Yes and a married status. Unlike email, it has no version
    ''' lock, so it can be edited on a version 1 return.
    ''' </summary>
    Public Sub SpouseBirthDateDatePicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
      Try
        Dim f = _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.ValueChangedByDataBindingInitiated)
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    ''' <summary>
    ''' Every lived-in-US change empties both lived-in-US dates. They open only while that answer is
    ''' Yes, on a version other than 1.
    ''' </summary>
    Public Sub SpouseLivedUSEndDateDatePicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
      Try
        Dim f = _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.ValueChangedByDataBindingInitiated)
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    ''' <summary>
    ''' Start and end dates carry identical locks, so the pair opens and closes together. No check
    ''' in this class compares the start date with the end date.
    ''' </summary>
    Public Sub SpouseLivedUSStartDateDatePicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
      Try
        Dim f = _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.ValueChangedByDataBindingInitiated)
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    ''' <summary>
    ''' The lived-with dates open only for a part-year lived-with answer and, through
    ''' VersionNo_LessThan4, only from version 4 on. For example, version 3 with part-year selected
    ''' still leaves both dates locked.
    ''' </summary>
    Public Sub SpouseLivedWithEndDateDatePicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
      Try
        Dim f = _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.ValueChangedByDataBindingInitiated)
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    ''' <summary>
    ''' Same locks and same clearing as the lived-with end date above.
    ''' </summary>
    Public Sub SpouseLivedWithStartDateDatePicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
      Try
        Dim f = _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.ValueChangedByDataBindingInitiated)
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

#End Region

    ''' <summary>
    ''' Take a valid, non-proforma, non-final return at version 2 and pick a Married status. Every
    ''' listed field is emptied. GetState then sees MaritalStatusID_IsNotMarried as false, so the
    ''' SSN and names open, while birth date, email, occupation and visa type stay locked because
    ''' include-spouse was just emptied. The same clears run on any status change, so moving between
    ''' two statuses also drops every spouse detail already entered.
    ''' </summary>
    Public Sub MaritalStatusIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
      Try
        With _cfg.Fields
          ' Each pair of lines runs both the HasValue and the Not HasValue branch, so every field
          ' listed is emptied on any change of marital status, whether a value was picked or
          ' cleared. Fields not listed here keep their values unless a handler below clears them.
          ' For example, the include-spouse handler clears deduction, foreign income and
          ' lived-in-US.
          If Not .MaritalStatusIDComboBox.SelectedValue.HasValue Then .CompositeSpouseSocialSecurityNoTextBox.Value = Nothing
          If .MaritalStatusIDComboBox.SelectedValue.HasValue Then .CompositeSpouseSocialSecurityNoTextBox.Value = Nothing
          If Not .MaritalStatusIDComboBox.SelectedValue.HasValue Then .InclSpouseYNAnswerIDComboBox.SelectedValue = Nothing
          If .MaritalStatusIDComboBox.SelectedValue.HasValue Then .InclSpouseYNAnswerIDComboBox.SelectedValue = Nothing
          If Not .MaritalStatusIDComboBox.SelectedValue.HasValue Then .MaritalStatusTextTextBox.Value = Nothing
          If .MaritalStatusIDComboBox.SelectedValue.HasValue Then .MaritalStatusTextTextBox.Value = Nothing
          If Not .MaritalStatusIDComboBox.SelectedValue.HasValue Then .SpouseAmericanOrGreenCardYNAnswerIDComboBox.SelectedValue = Nothing
          If .MaritalStatusIDComboBox.SelectedValue.HasValue Then .SpouseAmericanOrGreenCardYNAnswerIDComboBox.SelectedValue = Nothing
          If Not .MaritalStatusIDComboBox.SelectedValue.HasValue Then .SpouseBirthDateDatePicker.Value = Nothing
          If .MaritalStatusIDComboBox.SelectedValue.HasValue Then .SpouseBirthDateDatePicker.Value = Nothing
          If Not .MaritalStatusIDComboBox.SelectedValue.HasValue Then .SpouseEmailAddressTextBox.Value = Nothing
          If .MaritalStatusIDComboBox.SelectedValue.HasValue Then .SpouseEmailAddressTextBox.Value = Nothing
          If Not .MaritalStatusIDComboBox.SelectedValue.HasValue Then .SpouseFirstNameTextBox.Value = Nothing
          If .MaritalStatusIDComboBox.SelectedValue.HasValue Then .SpouseFirstNameTextBox.Value = Nothing
          If Not .MaritalStatusIDComboBox.SelectedValue.HasValue Then .SpouseLastNameTextBox.Value = Nothing
          If .MaritalStatusIDComboBox.SelectedValue.HasValue Then .SpouseLastNameTextBox.Value = Nothing
          If Not .MaritalStatusIDComboBox.SelectedValue.HasValue Then .SpouseLivedUSYNAnswerIDComboBox.SelectedValue = Nothing
          If .MaritalStatusIDComboBox.SelectedValue.HasValue Then .SpouseLivedUSYNAnswerIDComboBox.SelectedValue = Nothing
          If Not .MaritalStatusIDComboBox.SelectedValue.HasValue Then .SpouseLivedWithIDComboBox.SelectedValue = Nothing
          If .MaritalStatusIDComboBox.SelectedValue.HasValue Then .SpouseLivedWithIDComboBox.SelectedValue = Nothing
          If Not .MaritalStatusIDComboBox.SelectedValue.HasValue Then .SpouseMiddleNameTextBox.Value = Nothing
          If .MaritalStatusIDComboBox.SelectedValue.HasValue Then .SpouseMiddleNameTextBox.Value = Nothing
          If Not .MaritalStatusIDComboBox.SelectedValue.HasValue Then .SpouseNationalityTypeIDComboBox.SelectedValue = Nothing
          If .MaritalStatusIDComboBox.SelectedValue.HasValue Then .SpouseNationalityTypeIDComboBox.SelectedValue = Nothing
          If Not .MaritalStatusIDComboBox.SelectedValue.HasValue Then .SpouseOccupationTextBox.Value = Nothing
          If .MaritalStatusIDComboBox.SelectedValue.HasValue Then .SpouseOccupationTextBox.Value = Nothing
          If Not .MaritalStatusIDComboBox.SelectedValue.HasValue Then .SpouseVisaTypeIDComboBox.SelectedValue = Nothing
          If .MaritalStatusIDComboBox.SelectedValue.HasValue Then .SpouseVisaTypeIDComboBox.SelectedValue = Nothing
          ' The dirty flag is set after the clears so the clears themselves count as an unsaved
          ' change.
          _cfg.DataBinder.IsDirty = True
          ' The permission refresh reads the dirty flag just set, so Save's modal layer opens
          ' here, before RefreshState recomputes its state layer.
          Main_RefreshControlPermissions(UserInteractionType.ValueChangedByDataBindingInitiated)
          ' RefreshState runs after the clears because GetState reads the combos just emptied. Run
          ' earlier, it would compute locks from the old answers.
          RefreshState()
          End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        ' RefreshState has its own catch, so a failure there reaches this handler only as
        ' IsAbortAndClose being set, not as an exception. This Finally sees that same flag.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    ''' <summary>
    ''' Clearing include-spouse also clears the deduction, foreign-income and lived-in-US answers.
    ''' Those are the fields its Yes or No answer unlocks.
    ''' </summary>
    Public Sub InclSpouseYNAnswerIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
      Try
        With _cfg.Fields
          ' Deduction is locked by InclSpouseYNAnswerID_IsNotNo, while birth date, email,
          ' occupation and the visa fields are locked by InclSpouseYNAnswerID_IsNotYes. Switching
          ' the answer therefore moves editing from one group to the other.
          If Not .InclSpouseYNAnswerIDComboBox.SelectedValue.HasValue Then .SpouseDeductionIDComboBox.SelectedValue = Nothing
          If .InclSpouseYNAnswerIDComboBox.SelectedValue.HasValue Then .SpouseDeductionIDComboBox.SelectedValue = Nothing
          If Not .InclSpouseYNAnswerIDComboBox.SelectedValue.HasValue Then .SpouseForeignIncomeYNAnswerIDComboBox.SelectedValue = Nothing
          If .InclSpouseYNAnswerIDComboBox.SelectedValue.HasValue Then .SpouseForeignIncomeYNAnswerIDComboBox.SelectedValue = Nothing
          ' Lived-in-US is also gated by the combined include-spouse, nationality-type-Other and
          ' green-card lock, so its answer is cleared whenever include-spouse changes.
          If Not .InclSpouseYNAnswerIDComboBox.SelectedValue.HasValue Then .SpouseLivedUSYNAnswerIDComboBox.SelectedValue = Nothing
          If .InclSpouseYNAnswerIDComboBox.SelectedValue.HasValue Then .SpouseLivedUSYNAnswerIDComboBox.SelectedValue = Nothing
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.ValueChangedByDataBindingInitiated)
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
    ''' Changing the American-or-green-card answer clears include-spouse and deduction, which that
    ''' answer gates.
    ''' </summary>
    Public Sub SpouseAmericanOrGreenCardYNAnswerIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
      Try
        With _cfg.Fields
          ' Include-spouse and deduction both carry the
          ' SpouseAmericanOrGreenCardYNAnswerID_IsNotYes lock. Clearing them here means an answer
          ' chosen under one American-or-green-card value does not carry over to the next.
          If Not .SpouseAmericanOrGreenCardYNAnswerIDComboBox.SelectedValue.HasValue Then .InclSpouseYNAnswerIDComboBox.SelectedValue = Nothing
          If .SpouseAmericanOrGreenCardYNAnswerIDComboBox.SelectedValue.HasValue Then .InclSpouseYNAnswerIDComboBox.SelectedValue = Nothing
          If Not .SpouseAmericanOrGreenCardYNAnswerIDComboBox.SelectedValue.HasValue Then .SpouseDeductionIDComboBox.SelectedValue = Nothing
          If .SpouseAmericanOrGreenCardYNAnswerIDComboBox.SelectedValue.HasValue Then .SpouseDeductionIDComboBox.SelectedValue = Nothing
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.ValueChangedByDataBindingInitiated)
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
    ''' GetState does not read this combo, so the handler does not call RefreshState. The same holds
    ''' for foreign income and country 3.
    ''' </summary>
    Public Sub SpouseDeductionIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
      ' Deduction is a leaf, and nothing else is cleared from it. It is locked when there is no
      ' nationality type, when include-spouse is not No, when the American-or-green-card answer is
      ' not Yes, when green card is not Yes under nationality type Other, and on invalid
      ' nationality or a final return.
      Try
        Dim f = _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.ValueChangedByDataBindingInitiated)
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub


    ''' <summary>
    ''' Foreign income is a leaf cleared only by the include-spouse handler. It opens with
    ''' include-spouse Yes on a version other than 1.
    ''' </summary>
    Public Sub SpouseForeignIncomeYNAnswerIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
      Try
        Dim f = _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.ValueChangedByDataBindingInitiated)
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    ''' <summary>
    ''' Changing the green-card answer clears deduction and lived-in-US, which depend on it together
    ''' with nationality type Other.
    ''' </summary>
    Public Sub SpouseGreenCardYNAnswerIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
      Try
        With _cfg.Fields
          ' Every nationality-type change empties the green-card combo. That combo opens only
          ' while SpouseNationalityTypeID_IsNotOther is false and the version is not 1.
          If Not .SpouseGreenCardYNAnswerIDComboBox.SelectedValue.HasValue Then .SpouseDeductionIDComboBox.SelectedValue = Nothing
          If .SpouseGreenCardYNAnswerIDComboBox.SelectedValue.HasValue Then .SpouseDeductionIDComboBox.SelectedValue = Nothing
          If Not .SpouseGreenCardYNAnswerIDComboBox.SelectedValue.HasValue Then .SpouseLivedUSYNAnswerIDComboBox.SelectedValue = Nothing
          If .SpouseGreenCardYNAnswerIDComboBox.SelectedValue.HasValue Then .SpouseLivedUSYNAnswerIDComboBox.SelectedValue = Nothing
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.ValueChangedByDataBindingInitiated)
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
    ''' Any change to lived-in-US clears both its dates, so dates from a previous answer are never
    ''' kept.
    ''' </summary>
    Public Sub SpouseLivedUSYNAnswerIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
      Try
        With _cfg.Fields
          ' The marital-status, include-spouse, green-card and nationality-type handlers all empty
          ' the lived-in-US combo. Its two dates are emptied only here.
          If Not .SpouseLivedUSYNAnswerIDComboBox.SelectedValue.HasValue Then .SpouseLivedUSEndDateDatePicker.Value = Nothing
          If .SpouseLivedUSYNAnswerIDComboBox.SelectedValue.HasValue Then .SpouseLivedUSEndDateDatePicker.Value = Nothing
          If Not .SpouseLivedUSYNAnswerIDComboBox.SelectedValue.HasValue Then .SpouseLivedUSStartDateDatePicker.Value = Nothing
          If .SpouseLivedUSYNAnswerIDComboBox.SelectedValue.HasValue Then .SpouseLivedUSStartDateDatePicker.Value = Nothing
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.ValueChangedByDataBindingInitiated)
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
    ''' Any change to lived-with clears both its dates, which are open only for a part-year answer.
    ''' </summary>
    Public Sub SpouseLivedWithIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
      Try
        With _cfg.Fields
          ' Only the marital-status handler empties the lived-with combo, and only this handler
          ' empties its dates.
          If Not .SpouseLivedWithIDComboBox.SelectedValue.HasValue Then .SpouseLivedWithEndDateDatePicker.Value = Nothing
          If .SpouseLivedWithIDComboBox.SelectedValue.HasValue Then .SpouseLivedWithEndDateDatePicker.Value = Nothing
          If Not .SpouseLivedWithIDComboBox.SelectedValue.HasValue Then .SpouseLivedWithStartDateDatePicker.Value = Nothing
          If .SpouseLivedWithIDComboBox.SelectedValue.HasValue Then .SpouseLivedWithStartDateDatePicker.Value = Nothing
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.ValueChangedByDataBindingInitiated)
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

    Public Sub SpouseNationalityTypeIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
      Try
        With _cfg.Fields
          ' Unlike the other pairs, include-spouse is cleared only when the nationality type is
          ' emptied; choosing a type keeps its answer. Every other dependent listed is cleared on
          ' any change.
          If Not .SpouseNationalityTypeIDComboBox.SelectedValue.HasValue Then .InclSpouseYNAnswerIDComboBox.SelectedValue = Nothing
          ' Deduction, green card, lived-in-US and country 1 are emptied on every type change. For
          ' example, switching from one selected type to another keeps include-spouse but empties
          ' those four, so each must be answered again under the new type.
          If Not .SpouseNationalityTypeIDComboBox.SelectedValue.HasValue Then .SpouseDeductionIDComboBox.SelectedValue = Nothing
          If .SpouseNationalityTypeIDComboBox.SelectedValue.HasValue Then .SpouseDeductionIDComboBox.SelectedValue = Nothing
          If Not .SpouseNationalityTypeIDComboBox.SelectedValue.HasValue Then .SpouseGreenCardYNAnswerIDComboBox.SelectedValue = Nothing
          If .SpouseNationalityTypeIDComboBox.SelectedValue.HasValue Then .SpouseGreenCardYNAnswerIDComboBox.SelectedValue = Nothing
          If Not .SpouseNationalityTypeIDComboBox.SelectedValue.HasValue Then .SpouseLivedUSYNAnswerIDComboBox.SelectedValue = Nothing
          If .SpouseNationalityTypeIDComboBox.SelectedValue.HasValue Then .SpouseLivedUSYNAnswerIDComboBox.SelectedValue = Nothing
          If Not .SpouseNationalityTypeIDComboBox.SelectedValue.HasValue Then .SpouseNationalityCountry1IDComboBox.SelectedValue = Nothing
          If .SpouseNationalityTypeIDComboBox.SelectedValue.HasValue Then .SpouseNationalityCountry1IDComboBox.SelectedValue = Nothing
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.ValueChangedByDataBindingInitiated)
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

    Public Sub SpouseNationalityCountry1IDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
      Try
        With _cfg.Fields
          ' Emptying country 1 empties country 2, and the country 2 handler then does the same for
          ' country 3. Together with the HasNoSpouseNationalityCountry locks, the countries fill
          ' in order with no gaps.
          If Not .SpouseNationalityCountry1IDComboBox.SelectedValue.HasValue Then .SpouseNationalityCountry2IDComboBox.SelectedValue = Nothing
          ' Picking or replacing country 1 keeps countries 2 and 3, and only emptying country 1
          ' clears country 2. For example, with all three set, replacing country 1 leaves all
          ' three filled, while clearing it empties country 2, which RefreshState then locks.
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.ValueChangedByDataBindingInitiated)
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

    Public Sub SpouseNationalityCountry2IDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
      Try
        With _cfg.Fields
          ' As with country 1, only emptying country 2 clears country 3. Replacing country 2 with
          ' another value keeps country 3.
          If Not .SpouseNationalityCountry2IDComboBox.SelectedValue.HasValue Then .SpouseNationalityCountry3IDComboBox.SelectedValue = Nothing
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.ValueChangedByDataBindingInitiated)
          ' RefreshState runs here so the HasNoSpouseNationalityCountry2ID lock on country 3
          ' follows the new value.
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

    Public Sub SpouseNationalityCountry3IDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
      Try
        ' Country 3 ends the chain, so this handler clears nothing. Its locks come from country 2
        ' being empty, previous-year data, invalid nationality, a final return and version 1.
        Dim f = _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.ValueChangedByDataBindingInitiated)
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    ''' <summary>
    ''' Any change to visa type clears the free-text visa field, which is open only when the type is
    ''' Other.
    ''' </summary>
    Public Sub SpouseVisaTypeIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
      Try
        With _cfg.Fields
          If Not .SpouseVisaTypeIDComboBox.SelectedValue.HasValue Then .SpouseVisaTypeTextTextBox.Value = Nothing
          If .SpouseVisaTypeIDComboBox.SelectedValue.HasValue Then .SpouseVisaTypeTextTextBox.Value = Nothing
          _cfg.DataBinder.IsDirty = True
          Main_RefreshControlPermissions(UserInteractionType.ValueChangedByDataBindingInitiated)
          ' RefreshState runs because the SpouseVisaTypeID_IsNotOther lock on the free-text box is
          ' derived from this combo's selected row.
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

#End Region

#End Region

#Region "Permissions"

    ''' <summary>
    ''' Two layers are involved. This method sets only the modal permission on Save and Cancel,
    ''' based on the dirty flag. RefreshState sets the state permission, so Save can still be locked
    ''' here while dirty, for example on a final return.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(Optional ByVal userInteractionType As UserInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.None, Optional gridName As String = Nothing)
      ' Only Save and Cancel are touched here. Every handler calls this after marking dirty, so
      ' Save's modal layer tracks the flag. Unlike RefreshState, this method does not call
      ' ApplyPermissionType.
      With _cfg.Fields
        ' only set Save control permissions no states allowed and no higher base permission than allow update (typical for Save button)
        Static wasDirty As Boolean
        ' With IsDirty False, Save's modal layer becomes AlwaysDisallowUpdate and Cancel shows its
        ' default caption. The first edit that sets the flag True switches Save to AllowUpdate and
        ' Cancel to &Cancel.
        Dim isDirty = _cfg.DataBinder.IsDirty
        Dim canSave As Boolean = True
        If wasDirty <> isDirty Then wasDirty = isDirty
        ' Save is enabled by this layer only while the binder is dirty; a clean screen has nothing
        ' to write.
        If isDirty AndAlso canSave Then .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.AllowUpdate Else .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.AlwaysDisallowUpdate

        ' Toggle caption based on if the screen is dirty, or not - allows user to select whether to roll back changes, or cancel they screen.
        If isDirty Then .MainCancelButton.Caption = "&Cancel" Else .MainCancelButton.ResetCaption()
        ' Cancel is always allowed so the screen can be left whatever its state.
        .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.AllowUpdate
      End With

    End Sub

#End Region

#Region "State Definition"

    ''' <summary>
    ''' Builds a State from the current field values, one argument per lock condition, and reads
    ''' nothing else. Most combo tests start with Not HasValue OrElse, so an empty combo counts as
    ''' not Yes, not Married or not Other. The American test is the reverse: an empty type counts
    ''' like American. The version tests split as follows: version 1 makes ExactMatch(1) and
    ''' LessThan(4) true, versions 2 and 3 make GreaterThan(1) and LessThan(4) true, and version 4
    ''' makes only GreaterThan(1) true.
    ''' </summary>
    Protected Function GetState() As State
      ' Take the long include-spouse, Other and green-card expression at version 2, with
      ' nationality type Other and green card No. With include-spouse No, its first clause is
      ' true, type Other is true, green card not Yes is true and 2 is greater than 1, so the
      ' result is true. With include-spouse Yes, the first clause is false and so is the result.
      ' The later type-Other-or-green-card expression is true for any non-Other type and false
      ' only for Other with green card No.
      With _cfg.Fields
        ' Arguments are positional and mostly Boolean, so their order must match the State
        ' constructor's parameters; a swap still compiles and silently moves a lock onto the wrong
        ' field. Every SelectedDataRow read sits behind a HasValue test joined by OrElse or
        ' AndAlso, so the row is only read when something is selected. Keep short-circuit
        ' operators when editing these lines.
        Return New State(
           (Not .TaxReturnID.HasValue),
           (.TaxReturnID.HasValue),
           (Not .SpouseNationalityCountry1IDComboBox.SelectedValue.HasValue),
           (Not .SpouseNationalityCountry2IDComboBox.SelectedValue.HasValue),
           ((Not .SpouseNationalityTypeIDComboBox.SelectedValue.HasValue) AndAlso (.VersionNo.GreaterThan(1))),
           (GeneralHelpers.ExactMatch(.HasPrevYearMaritalStatusData, True)),
           ((Not .InclSpouseYNAnswerIDComboBox.SelectedValue.HasValue) OrElse (Not GeneralHelpers.ExactMatch(.InclSpouseYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISNO), True))),
           ((Not .InclSpouseYNAnswerIDComboBox.SelectedValue.HasValue) OrElse (Not GeneralHelpers.ExactMatch(.InclSpouseYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True))),
           ((Not .InclSpouseYNAnswerIDComboBox.SelectedValue.HasValue) OrElse (Not GeneralHelpers.ExactMatch(.InclSpouseYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True))) AndAlso _
       (.SpouseNationalityTypeIDComboBox.SelectedValue.HasValue AndAlso GeneralHelpers.ExactMatch(.SpouseNationalityTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(NationalityType.Fields.ISOTHER), True)) AndAlso _
       ((Not .SpouseGreenCardYNAnswerIDComboBox.SelectedValue.HasValue) OrElse (Not GeneralHelpers.ExactMatch(.SpouseGreenCardYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True))) AndAlso _
       (.VersionNo.GreaterThan(1)),
           (GeneralHelpers.ExactMatch(.IsProformaMaritalStatus, False)),
           (GeneralHelpers.ExactMatch(.IsNotValidNationality, True)),
           (GeneralHelpers.ExactMatch(.IsProformaMaritalStatus, True)),
           ((GeneralHelpers.ExactMatch(.IsProformaMaritalStatus, True)) AndAlso (GeneralHelpers.ExactMatch(.IsPlaceholderSpouseSocialSecurityNo, False))),
           ((Not .SpouseNationalityTypeIDComboBox.SelectedValue.HasValue) OrElse (Not GeneralHelpers.ExactMatch(.SpouseNationalityTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(NationalityType.Fields.ISOTHER), True))) OrElse
           ((.SpouseNationalityTypeIDComboBox.SelectedValue.HasValue AndAlso (GeneralHelpers.ExactMatch(.SpouseNationalityTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(NationalityType.Fields.ISOTHER), True))) AndAlso (Not .SpouseGreenCardYNAnswerIDComboBox.SelectedValue.HasValue OrElse (GeneralHelpers.ExactMatch(.SpouseGreenCardYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True)))),
           (Not .MaritalStatusIDComboBox.SelectedValue.HasValue) OrElse (Not GeneralHelpers.ExactMatch(.MaritalStatusIDComboBox.SelectedDataRow.Field(Of Boolean)(MaritalStatus.Fields.ISMARRIED), True)),
           ((Not .MaritalStatusIDComboBox.SelectedValue.HasValue OrElse (Not GeneralHelpers.ExactMatch(.MaritalStatusIDComboBox.SelectedDataRow.Field(Of Boolean)(MaritalStatus.Fields.ISMARRIED), True))) AndAlso _
          (GeneralHelpers.ExactMatch(.HasProformaData, True))),
           ((Not .MaritalStatusIDComboBox.SelectedValue.HasValue) OrElse (Not GeneralHelpers.ExactMatch(.MaritalStatusIDComboBox.SelectedDataRow.Field(Of Boolean)(MaritalStatus.Fields.ISOTHER), True))),
           ((Not .SpouseAmericanOrGreenCardYNAnswerIDComboBox.SelectedValue.HasValue OrElse (Not GeneralHelpers.ExactMatch(.SpouseAmericanOrGreenCardYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True))) AndAlso (GeneralHelpers.ExactMatch(.VersionNo, 1))),
           ((Not .SpouseGreenCardYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not (GeneralHelpers.ExactMatch(.SpouseGreenCardYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True))) AndAlso _
          (.SpouseNationalityTypeIDComboBox.SelectedValue.HasValue AndAlso ((GeneralHelpers.ExactMatch(.SpouseNationalityTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(NationalityType.Fields.ISOTHER), True))))),
           ((Not .SpouseLivedUSYNAnswerIDComboBox.SelectedValue.HasValue) OrElse (Not GeneralHelpers.ExactMatch(.SpouseLivedUSYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True))),
           ((Not .SpouseLivedWithIDComboBox.SelectedValue.HasValue) OrElse (Not GeneralHelpers.ExactMatch(.SpouseLivedWithIDComboBox.SelectedDataRow.Field(Of Boolean)(LivedWith.Fields.ISPARTYEAR), True))),
           ((Not .SpouseNationalityTypeIDComboBox.SelectedValue.HasValue) OrElse (GeneralHelpers.ExactMatch(.SpouseNationalityTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(NationalityType.Fields.ISAMERICAN), True))),
           ((Not .SpouseNationalityTypeIDComboBox.SelectedValue.HasValue) OrElse (Not GeneralHelpers.ExactMatch(.SpouseNationalityTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(NationalityType.Fields.ISOTHER), True))),
           ((Not .SpouseVisaTypeIDComboBox.SelectedValue.HasValue) OrElse (Not GeneralHelpers.ExactMatch(.SpouseVisaTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(VisaType.Fields.ISOTHER), True))),
            .TaxReturnStatusID_IsFinal.ExactMatch(True),
            .VersionNo.GreaterThan(1),
            .VersionNo.LessThan(4),
            .VersionNo.ExactMatch(1))
      End With
    End Function


    ''' <summary>
    ''' This recomputes State from the current field values and reapplies every control's lock. Call
    ''' it after any change to a value that GetState reads.
    ''' </summary>
    Public Sub RefreshState()
      ' Any exception here, including one from GetState reading a selected row, goes to
      ' SetAbortAndClose, and the screen goes down the critical-error path. Callers are not told
      ' through an exception.
      Try
        With _cfg.Fields
          ' _currentState is replaced before any lock is applied, so CurrentState already reflects
          ' the new values while the rules run.
          _currentState = GetState()
          ' Save's state permission is reset with the others but applied last, after every rule
          ' that can lock it has run.
          .MainSaveButton.ControlPermissions.ResetState()
          ' Only the state layer is written in this method. The modal layer that
          ' Main_RefreshControlPermissions set on Save is not touched here.
          .CompositeSpouseSocialSecurityNoTextBox.ControlPermissions.ResetState()
          .InclSpouseYNAnswerIDComboBox.ControlPermissions.ResetState()
          .MaritalStatusIDComboBox.ControlPermissions.ResetState()
          .MaritalStatusTextTextBox.ControlPermissions.ResetState()
          .SpouseAmericanOrGreenCardYNAnswerIDComboBox.ControlPermissions.ResetState()
          .SpouseBirthDateDatePicker.ControlPermissions.ResetState()
          .SpouseDeductionIDComboBox.ControlPermissions.ResetState()
          .SpouseEmailAddressTextBox.ControlPermissions.ResetState()
          .SpouseFirstNameTextBox.ControlPermissions.ResetState()
          .SpouseForeignIncomeYNAnswerIDComboBox.ControlPermissions.ResetState()
          .SpouseGreenCardYNAnswerIDComboBox.ControlPermissions.ResetState()
          .SpouseLastNameTextBox.ControlPermissions.ResetState()
          .SpouseLivedUSEndDateDatePicker.ControlPermissions.ResetState()
          .SpouseLivedUSStartDateDatePicker.ControlPermissions.ResetState()
          .SpouseLivedUSYNAnswerIDComboBox.ControlPermissions.ResetState()
          .SpouseLivedWithEndDateDatePicker.ControlPermissions.ResetState()
          .SpouseLivedWithIDComboBox.ControlPermissions.ResetState()
          .SpouseLivedWithStartDateDatePicker.ControlPermissions.ResetState()
          .SpouseMiddleNameTextBox.ControlPermissions.ResetState()
          .SpouseNationalityCountry1IDComboBox.ControlPermissions.ResetState()
          .SpouseNationalityCountry2IDComboBox.ControlPermissions.ResetState()
          .SpouseNationalityCountry3IDComboBox.ControlPermissions.ResetState()
          .SpouseNationalityTypeIDComboBox.ControlPermissions.ResetState()
          .SpouseOccupationTextBox.ControlPermissions.ResetState()
          .SpouseVisaTypeIDComboBox.ControlPermissions.ResetState()
          .SpouseVisaTypeTextTextBox.ControlPermissions.ResetState()
          ' The clear-proforma button is reset and reapplied together with the fields, so its lock
          ' follows the proforma flag on every refresh.
          .Main_ClearProformaSpouseInfoButton.ControlPermissions.ResetState()
          ' The rules below only ever lock a control. Nothing in them unlocks, so the ResetState
          ' calls above are what let a field reopen once its condition turns false. Several rules
          ' can hit the same control; any one of them is enough to lock it, and their order among
          ' themselves does not change the result.
          If _currentState.IsNotValidNationality Then .CompositeSpouseSocialSecurityNoTextBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          ' A proforma return locks the SSN only when it is not the placeholder value. That way a
          ' placeholder can still be replaced with the real number while the names stay locked.
          If _currentState.IsProformaMaritalStatusAndIsNotPlaceholderSpouseSocialSecurityNo Then .CompositeSpouseSocialSecurityNoTextBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          ' A status not flagged Married locks the SSN here. The same rule also locks
          ' include-spouse, American-or-green-card, birth date, email, the three names,
          ' lived-in-US, lived-with, nationality type, occupation and visa type below.
          If _currentState.MaritalStatusID_IsNotMarried Then .CompositeSpouseSocialSecurityNoTextBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          ' TaxReturnStatusID_IsFinal appears on every field reset above and on Save, so a final
          ' return leaves the whole state layer locked.
          If _currentState.TaxReturnStatusID_IsFinal Then .CompositeSpouseSocialSecurityNoTextBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          ' IsNotValidNationality likewise appears on every field and on Save. While it holds,
          ' nothing can be edited or saved through this layer.
          If _currentState.IsNotValidNationality Then .InclSpouseYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.MaritalStatusID_IsNotMarried Then .InclSpouseYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.SpouseAmericanOrGreenCardYNAnswerID_IsNotYes Then .InclSpouseYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.TaxReturnStatusID_IsFinal Then .InclSpouseYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.IsNotValidNationality Then .MaritalStatusIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          ' A proforma marital status locks the status combo, its text and the three name boxes.
          ' The SSN uses the narrower placeholder rule above instead.
          If _currentState.IsProformaMaritalStatus Then .MaritalStatusIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.TaxReturnStatusID_IsFinal Then .MaritalStatusIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.IsNotValidNationality Then .MaritalStatusTextTextBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.IsProformaMaritalStatus Then .MaritalStatusTextTextBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.MaritalStatusID_IsNotOther Then .MaritalStatusTextTextBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.TaxReturnStatusID_IsFinal Then .MaritalStatusTextTextBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.IsNotValidNationality Then .SpouseAmericanOrGreenCardYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.MaritalStatusID_IsNotMarried Then .SpouseAmericanOrGreenCardYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.TaxReturnStatusID_IsFinal Then .SpouseAmericanOrGreenCardYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          ' Version gating works like this. At version 1 this combo stays open, while nationality,
          ' email, occupation, visa type, foreign income and lived-in-US fields are locked. At
          ' versions 2 and 3 this combo is locked and those fields open. The lived-with fields
          ' stay locked below version 4, so they open only from version 4 on.
          If _currentState.VersionNo_GreaterThan1 Then .SpouseAmericanOrGreenCardYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.InclSpouseYNAnswerID_IsNotYes Then .SpouseBirthDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.IsNotValidNationality Then .SpouseBirthDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.MaritalStatusID_IsNotMarried Then .SpouseBirthDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.MaritalStatusID_IsNotMarried_HasProforma Then .SpouseBirthDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.TaxReturnStatusID_IsFinal Then .SpouseBirthDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          ' Deduction opens only when a nationality type is set, include-spouse is No, the
          ' American-or-green-card answer is Yes, and nationality type Other is not paired with a
          ' green card answer other than Yes, all on a valid, non-final return.
          If _currentState.HasNoSpouseNationalityTypeID Then .SpouseDeductionIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.InclSpouseYNAnswerID_IsNotNo Then .SpouseDeductionIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.IsNotValidNationality Then .SpouseDeductionIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.SpouseAmericanOrGreenCardYNAnswerID_IsNotYes Then .SpouseDeductionIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.SpouseGreenCardYNAnswerID_IsNotYes_SpouseNationalityTypeID_IsOther Then .SpouseDeductionIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.TaxReturnStatusID_IsFinal Then .SpouseDeductionIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.InclSpouseYNAnswerID_IsNotYes Then .SpouseEmailAddressTextBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.IsNotValidNationality Then .SpouseEmailAddressTextBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.MaritalStatusID_IsNotMarried Then .SpouseEmailAddressTextBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.MaritalStatusID_IsNotMarried_HasProforma Then .SpouseEmailAddressTextBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.TaxReturnStatusID_IsFinal Then .SpouseEmailAddressTextBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.VersionNoEquals1 Then .SpouseEmailAddressTextBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.IsNotValidNationality Then .SpouseFirstNameTextBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.IsProformaMaritalStatus Then .SpouseFirstNameTextBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.MaritalStatusID_IsNotMarried Then .SpouseFirstNameTextBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.TaxReturnStatusID_IsFinal Then .SpouseFirstNameTextBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.InclSpouseYNAnswerID_IsNotYes Then .SpouseForeignIncomeYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.IsNotValidNationality Then .SpouseForeignIncomeYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.TaxReturnStatusID_IsFinal Then .SpouseForeignIncomeYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.VersionNoEquals1 Then .SpouseForeignIncomeYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.IsNotValidNationality Then .SpouseGreenCardYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.SpouseNationalityTypeID_IsNotOther Then .SpouseGreenCardYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.TaxReturnStatusID_IsFinal Then .SpouseGreenCardYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.VersionNoEquals1 Then .SpouseGreenCardYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.IsNotValidNationality Then .SpouseLastNameTextBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.IsProformaMaritalStatus Then .SpouseLastNameTextBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.MaritalStatusID_IsNotMarried Then .SpouseLastNameTextBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.TaxReturnStatusID_IsFinal Then .SpouseLastNameTextBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.IsNotValidNationality Then .SpouseLivedUSEndDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.SpouseLivedUSYNAnswerID_IsNotYes Then .SpouseLivedUSEndDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.TaxReturnStatusID_IsFinal Then .SpouseLivedUSEndDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.VersionNoEquals1 Then .SpouseLivedUSEndDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.IsNotValidNationality Then .SpouseLivedUSStartDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.SpouseLivedUSYNAnswerID_IsNotYes Then .SpouseLivedUSStartDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.TaxReturnStatusID_IsFinal Then .SpouseLivedUSStartDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.VersionNoEquals1 Then .SpouseLivedUSStartDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.HasNoSpouseNationalityTypeID Then .SpouseLivedUSYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          ' Lived-in-US has seven lock rules: no nationality type, the combined include-spouse,
          ' Other and green-card rule, invalid nationality, IsSpouseAmericanOrGCH, a non-married
          ' status, a final return and version 1.
          If _currentState.InclSpouseYNAnswerID_IsNotYes_SpouseNatTypeID_IsOther_SpouseGC_IsNotYes Then .SpouseLivedUSYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.IsNotValidNationality Then .SpouseLivedUSYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.IsSpouseAmericanOrGCH Then .SpouseLivedUSYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.MaritalStatusID_IsNotMarried Then .SpouseLivedUSYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.TaxReturnStatusID_IsFinal Then .SpouseLivedUSYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.VersionNoEquals1 Then .SpouseLivedUSYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.IsNotValidNationality Then .SpouseLivedWithEndDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.SpouseLivedWithID_IsNotPartYear Then .SpouseLivedWithEndDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.TaxReturnStatusID_IsFinal Then .SpouseLivedWithEndDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          ' VersionNo_LessThan4 locks all three lived-with controls, so versions 1 to 3 cannot
          ' edit them at all.
          If _currentState.VersionNo_LessThan4 Then .SpouseLivedWithEndDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.IsNotValidNationality Then .SpouseLivedWithIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.MaritalStatusID_IsNotMarried Then .SpouseLivedWithIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.TaxReturnStatusID_IsFinal Then .SpouseLivedWithIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.VersionNo_LessThan4 Then .SpouseLivedWithIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.IsNotValidNationality Then .SpouseLivedWithStartDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.SpouseLivedWithID_IsNotPartYear Then .SpouseLivedWithStartDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.TaxReturnStatusID_IsFinal Then .SpouseLivedWithStartDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.VersionNo_LessThan4 Then .SpouseLivedWithStartDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.IsNotValidNationality Then .SpouseMiddleNameTextBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.IsProformaMaritalStatus Then .SpouseMiddleNameTextBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.MaritalStatusID_IsNotMarried Then .SpouseMiddleNameTextBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.TaxReturnStatusID_IsFinal Then .SpouseMiddleNameTextBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          ' Previous-year marital status data locks the nationality type and all three country
          ' combos.
          If _currentState.HasPrevYearMaritalStatusData Then .SpouseNationalityCountry1IDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.IsNotValidNationality Then .SpouseNationalityCountry1IDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          ' Country 1 is locked while SpouseNationalityTypeID_IsAmerican holds. Countries 2 and 3
          ' lack that rule and are held shut through the empty-country chain instead.
          If _currentState.SpouseNationalityTypeID_IsAmerican Then .SpouseNationalityCountry1IDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.TaxReturnStatusID_IsFinal Then .SpouseNationalityCountry1IDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.VersionNoEquals1 Then .SpouseNationalityCountry1IDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          ' Country 2 stays locked until country 1 has a value, and country 3 until country 2 has
          ' one.
          If _currentState.HasNoSpouseNationalityCountry1ID Then .SpouseNationalityCountry2IDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.HasPrevYearMaritalStatusData Then .SpouseNationalityCountry2IDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.IsNotValidNationality Then .SpouseNationalityCountry2IDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.TaxReturnStatusID_IsFinal Then .SpouseNationalityCountry2IDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.VersionNoEquals1 Then .SpouseNationalityCountry2IDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.HasNoSpouseNationalityCountry2ID Then .SpouseNationalityCountry3IDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.HasPrevYearMaritalStatusData Then .SpouseNationalityCountry3IDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.IsNotValidNationality Then .SpouseNationalityCountry3IDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.TaxReturnStatusID_IsFinal Then .SpouseNationalityCountry3IDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.VersionNoEquals1 Then .SpouseNationalityCountry3IDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.HasPrevYearMaritalStatusData Then .SpouseNationalityTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.IsNotValidNationality Then .SpouseNationalityTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.MaritalStatusID_IsNotMarried Then .SpouseNationalityTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.TaxReturnStatusID_IsFinal Then .SpouseNationalityTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.VersionNoEquals1 Then .SpouseNationalityTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.InclSpouseYNAnswerID_IsNotYes Then .SpouseOccupationTextBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.IsNotValidNationality Then .SpouseOccupationTextBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.MaritalStatusID_IsNotMarried Then .SpouseOccupationTextBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.MaritalStatusID_IsNotMarried_HasProforma Then .SpouseOccupationTextBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.TaxReturnStatusID_IsFinal Then .SpouseOccupationTextBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.VersionNoEquals1 Then .SpouseOccupationTextBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.InclSpouseYNAnswerID_IsNotYes Then .SpouseVisaTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.IsNotValidNationality Then .SpouseVisaTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.MaritalStatusID_IsNotMarried Then .SpouseVisaTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.MaritalStatusID_IsNotMarried_HasProforma Then .SpouseVisaTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.TaxReturnStatusID_IsFinal Then .SpouseVisaTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.VersionNoEquals1 Then .SpouseVisaTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.InclSpouseYNAnswerID_IsNotYes Then .SpouseVisaTypeTextTextBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.IsNotValidNationality Then .SpouseVisaTypeTextTextBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.SpouseVisaTypeID_IsNotOther Then .SpouseVisaTypeTextTextBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.TaxReturnStatusID_IsFinal Then .SpouseVisaTypeTextTextBox.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          ' Save's state layer has only these two rules. As far as this layer goes, a dirty screen
          ' can be saved on any version and marital status, provided nationality is valid and the
          ' return is not final.
          If _currentState.IsNotValidNationality Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          If _currentState.TaxReturnStatusID_IsFinal Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.DisallowUpdate
          ' The clear-proforma button is gated only by whether the marital status is proforma; no
          ' version, finality or nationality rule touches it.
          If _currentState.IsNotProformaMaritalStatus Then .Main_ClearProformaSpouseInfoButton.ControlPermissions.StatePermissionType = PermissionType.AlwaysDisallowUpdate
          ' Each control reset above is applied here after all rules have run. A control added to
          ' the reset list needs a matching apply call, or its newly set state is not applied by
          ' this method.
          .CompositeSpouseSocialSecurityNoTextBox.ControlPermissions.ApplyPermissionType()
          .InclSpouseYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
          .MaritalStatusIDComboBox.ControlPermissions.ApplyPermissionType()
          .MaritalStatusTextTextBox.ControlPermissions.ApplyPermissionType()
          .SpouseAmericanOrGreenCardYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
          .SpouseBirthDateDatePicker.ControlPermissions.ApplyPermissionType()
          .SpouseDeductionIDComboBox.ControlPermissions.ApplyPermissionType()
          .SpouseEmailAddressTextBox.ControlPermissions.ApplyPermissionType()
          .SpouseFirstNameTextBox.ControlPermissions.ApplyPermissionType()
          .SpouseForeignIncomeYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
          .SpouseGreenCardYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
          .SpouseLastNameTextBox.ControlPermissions.ApplyPermissionType()
          .SpouseLivedUSEndDateDatePicker.ControlPermissions.ApplyPermissionType()
          .SpouseLivedUSStartDateDatePicker.ControlPermissions.ApplyPermissionType()
          .SpouseLivedUSYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
          .SpouseLivedWithEndDateDatePicker.ControlPermissions.ApplyPermissionType()
          .SpouseLivedWithIDComboBox.ControlPermissions.ApplyPermissionType()
          .SpouseLivedWithStartDateDatePicker.ControlPermissions.ApplyPermissionType()
          .SpouseMiddleNameTextBox.ControlPermissions.ApplyPermissionType()
          .SpouseNationalityCountry1IDComboBox.ControlPermissions.ApplyPermissionType()
          .SpouseNationalityCountry2IDComboBox.ControlPermissions.ApplyPermissionType()
          .SpouseNationalityCountry3IDComboBox.ControlPermissions.ApplyPermissionType()
          .SpouseNationalityTypeIDComboBox.ControlPermissions.ApplyPermissionType()
          .SpouseOccupationTextBox.ControlPermissions.ApplyPermissionType()
          .SpouseVisaTypeIDComboBox.ControlPermissions.ApplyPermissionType()
          .SpouseVisaTypeTextTextBox.ControlPermissions.ApplyPermissionType()
          ' The clear-proforma button gets AlwaysDisallowUpdate rather than DisallowUpdate. It is
          ' the only state lock of that kind in this method.
          .Main_ClearProformaSpouseInfoButton.ControlPermissions.ApplyPermissionType()
          .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        ' As in the handlers, the critical-error path runs only when the abort flag is set. A
        ' caller's own Finally then sees the same flag.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

#End Region

#Region "Standard"

#Region "Dialog"

    ''' <summary>
    ''' Runs the save sequence: the gates, the custom pre-save, the binder save, and then one of
    ''' three endings chosen by IsCloseOnSave and IsResetOnSave. A button click and Alt+S both end
    ''' here.
    ''' </summary>
    Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
      Dim success As Boolean = True
      With _cfg.Fields
        ' There are three gates before writing: the Save button's current permission, the binder's
        ' pre-save check, and the custom pre-save method. Any one of them failing ends the click
        ' with nothing saved.
        If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.AllowUpdate OrElse Not (_cfg.DataBinder.Main_PreSave()) Then Exit Sub
        Try
          ' The custom pre-save runs only after the binder's own Main_PreSave has passed. Its
          ' result replaces CustomMethodResult on the shared configuration.
          _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
          ' A failed result ends the click before Main_Save. If it carries no message, the user
          ' sees nothing.
          If Not _cfg.CustomMethodResult.Success Then
            If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
            Exit Sub
          End If
        Catch ex As Exception
          ' A custom pre-save exception is logged and the save abandoned. The screen stays open
          ' rather than aborting, unlike the field handlers.
          MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_MaritalStatus\TaxReturn_MaritalStatus.Editor\BusinessLogic.vb", "MainSaveButton_Click")
          ' The text shown is the fixed prefix, two line breaks and the exception message.
          MessageBoxHelper.ShowOK(String.Format("{0} performing the pre save action:{1}{2}{3}", "An error occurred while", vbCrLf, vbCrLf, ex.Message), False)
          Exit Sub
        End Try
        ' Main_Save is outside any Try in this method, so an exception it throws goes to the
        ' caller; on the Alt+S path that is KeyDown's abort handling. When it returns False,
        ' neither ending below runs and the screen stays open on the same data.
        Dim isSaved As Boolean = _cfg.DataBinder.Main_Save()
        If isSaved And success Then
          ' With IsCloseOnSave True, the OK result is set, which closes a form shown with
          ' ShowDialog. With both flags False, the record is reloaded by its current TaxReturnID.
          ' With IsResetOnSave True, this branch does nothing and the block below reloads instead.
          If _cfg.IsCloseOnSave Then
            _cfg.DialogForm.DialogResult = DialogResult.OK
          Else
            If Not _cfg.IsResetOnSave Then
              ' Clearing IsInitialised before Refresh makes the refresh run as a fresh load.
              _cfg.IsInitialised = False
              ' The record's current TaxReturnID is copied into the spawn parameters so the
              ' refresh reloads that record rather than the one the screen was opened with.
              _cfg.SpawnParameters.TaxReturnID = .TaxReturnID
              _cfg.Refresh()
            End If
          End If
        End If
        ' Reset-on-save refreshes without carrying TaxReturnID forward.
        If isSaved And success AndAlso _cfg.IsResetOnSave Then
          _cfg.IsInitialised = False
          _cfg.Refresh()
        End If
      End With
    End Sub

    ''' <summary>
    ''' A click and Alt+C both end here. Sender and e are not read, so the Nothing values passed
    ''' from KeyDown change nothing.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
      With _cfg.Fields
        ' No save or dirty check happens here, so unsaved edits are not written. The result is set
        ' to Cancel before Close so callers see Cancel.
        _cfg.DialogForm.DialogResult = DialogResult.Cancel
        _cfg.DialogForm.Close()
      End With
    End Sub

#End Region

#End Region

  End Class
End Namespace
