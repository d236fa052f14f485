' Runs an editor dialog for a gift record that belongs to a tax return. It reacts to shortcut keys
' and field edits, decides which inputs and buttons are enabled or read-only, and carries out
' save, cancel and delete. Each field-edit handler marks the shared DataBinder dirty and then
' calls Main_RefreshControlPermissions, which uses Main_IsValid to decide whether Save is allowed.
' TaxReturnID_TextChanged loads three values from the tax return, and RefreshState turns them into
' a State that locks inputs. Handlers send any exception to the configuration's abort-and-close
' path, then report through MainForm.ScreenCriticalError.
Imports System.Xml.Serialization
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main.Screens.USP

Namespace TaxGift_FromCorp.Editor
  Public Class BusinessLogic

    ''' <summary>
    ''' Shared screen context, set once in the constructor. Every method reaches the fields, binder,
    ''' dialog and spawn parameters through it, and nothing here checks it for Nothing.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Replaced only by RefreshState, and exposed within the assembly through CurrentState.
    ''' </summary>
    Private _currentState As State

    Friend ReadOnly Property CurrentState As State
      Get
        Return _currentState
      End Get
    End Property

    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' F7 and F8 move focus forward and back. F12 and F11 only highlight Save and Cancel. Alt+S and
    ''' Alt+C act only when the matching button's current permission is Enabled: they select it,
    ''' then call its click logic directly with Nothing for sender and e. The handlers never read
    ''' sender or e, so that is fine.
    ''' </summary>
    Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
      Try

        With _cfg
                  If e.KeyCode = Keys.F7 Then ' next control
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                  ElseIf e.KeyCode = Keys.F8 Then ' previous control
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

            ElseIf e.KeyCode = Keys.F12 Then 'MainSaveButton Button

              ' Highlight only; unlike Alt+S, F12 does not save.
              _cfg.Fields.MainSaveButton.Highlight()
            ElseIf e.Alt And e.KeyCode = Keys.S Then 'MainSaveButton Button
              ' Without this guard the shortcut could save while the button is disabled or
              ' read-only.
              If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                .Fields.MainSaveButton.Select()
                ' Called through the configuration's BusinessLogic rather than Me.
                ' MainSaveButton_Click checks the same permission again before saving.
                .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
              End If
            ElseIf e.KeyCode = Keys.F11 Then 'MainCancelButton Button
              _cfg.Fields.MainCancelButton.Highlight()
            ElseIf e.Alt And e.KeyCode = Keys.C Then 'MainCancelButton Button
              If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                .Fields.MainCancelButton.Select()
                .BusinessLogic.CancelButton_Click(Nothing, Nothing)
              End If

            End If
          End With
      Catch s As ScreenDataException
        ' A ScreenDataException passes on its parameter text and user-facing message. The last two
        ' arguments name the source location and method for the error report.
        _cfg.SetAbortAndClose(s, s.Message, s.ParameterText, s.UserErrorMessage,, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxGift_FromCorp\TaxGift_FromCorp.Editor\BusinessLogic.vb", "KeyDown")
    Catch ex As Exception
        ' Any other exception is passed on without parameter or user text.
        _cfg.SetAbortAndClose(ex,,,,, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxGift_FromCorp\TaxGift_FromCorp.Editor\BusinessLogic.vb", "KeyDown")
      Finally
        ' The Finally block also runs on success, so the critical-error path fires whenever the
        ' abort flag is set, whether a catch above set it or it was already set.
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        Else

        End If
      End Try
    End Sub


    ''' <summary>
    ''' Fills three cached fields from the selected tax return, which GetState later turns into
    ''' locking rules. If no return is selected, the two flags become False and VersionNo becomes
    ''' Nothing. The fields are only loaded here; RefreshState has to run for them to affect the
    ''' controls.
    ''' </summary>
    Public Sub TaxReturnID_TextChanged(sender As System.Object, e As System.EventArgs)

       Try
        With _cfg.Fields
          ' CType(Nothing, Boolean) is False, so a missing return reads the same as a return whose
          ' flag is False.
          If .TaxReturnID IsNot Nothing Then .InclSpouse_IsNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_Simple.Fields.INCLSPOUSE_ISNO, True) Else .InclSpouse_IsNo = CType(Nothing, Boolean)
          If .TaxReturnID IsNot Nothing Then .TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL, True) Else .TaxReturnStatusID_IsFinal = CType(Nothing, Boolean)
          ' Integer? keeps "no return" (Nothing) apart from a real version number. For example,
          ' version 1 later makes VersionNoEquals1 true, which locks the TSJ combo.
          If .TaxReturnID IsNot Nothing Then .VersionNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_Simple.Fields.VERSIONNO, True) Else .VersionNo = Nothing

        End With
      Catch s As ScreenDataException
        _cfg.SetAbortAndClose(s, s.Message, s.ParameterText, s.UserErrorMessage,, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxGift_FromCorp\TaxGift_FromCorp.Editor\BusinessLogic.vb", "TaxReturnID_TextChanged")
    Catch ex As Exception
        _cfg.SetAbortAndClose(ex,,,,, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxGift_FromCorp\TaxGift_FromCorp.Editor\BusinessLogic.vb", "TaxReturnID_TextChanged")
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        Else

        End If
      End Try
    End Sub

    ''' <summary>
    ''' Like each edit handler below, this sets IsDirty first. Main_RefreshControlPermissions reads
    ''' that flag to enable Save and to relabel Cancel, so the order matters.
    ''' </summary>
    Public Sub CurrencyIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

       Try
        With _cfg.Fields
          _cfg.DataBinder.IsDirty = True
          'refresh control permissions
          Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ValueChanged)
        End With
      Catch s As ScreenDataException
        _cfg.SetAbortAndClose(s, s.Message, s.ParameterText, s.UserErrorMessage,, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxGift_FromCorp\TaxGift_FromCorp.Editor\BusinessLogic.vb", "CurrencyIDComboBox_SelectedValueChanged")
    Catch ex As Exception
        _cfg.SetAbortAndClose(ex,,,,, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxGift_FromCorp\TaxGift_FromCorp.Editor\BusinessLogic.vb", "CurrencyIDComboBox_SelectedValueChanged")
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        Else

        End If
      End Try
    End Sub

    ''' <summary>
    ''' Same pattern as above; the amount is one of the values Main_IsValid requires.
    ''' </summary>
    Public Sub GiftAmtTextBox_TextChanged(sender As System.Object, e As System.EventArgs)

       Try
        With _cfg.Fields
          _cfg.DataBinder.IsDirty = True
          'refresh control permissions
          Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ValueChanged)
        End With
      Catch s As ScreenDataException
        _cfg.SetAbortAndClose(s, s.Message, s.ParameterText, s.UserErrorMessage,, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxGift_FromCorp\TaxGift_FromCorp.Editor\BusinessLogic.vb", "GiftAmtTextBox_TextChanged")
    Catch ex As Exception
        _cfg.SetAbortAndClose(ex,,,,, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxGift_FromCorp\TaxGift_FromCorp.Editor\BusinessLogic.vb", "GiftAmtTextBox_TextChanged")
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        Else

        End If
      End Try
    End Sub

    ''' <summary>
    ''' Same pattern as above; the corp type selection is required by Main_IsValid.
    ''' </summary>
    Public Sub GiftCorpTypeIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

       Try
        With _cfg.Fields
          _cfg.DataBinder.IsDirty = True
          'refresh control permissions
          Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ValueChanged)
        End With
      Catch s As ScreenDataException
        _cfg.SetAbortAndClose(s, s.Message, s.ParameterText, s.UserErrorMessage,, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxGift_FromCorp\TaxGift_FromCorp.Editor\BusinessLogic.vb", "GiftCorpTypeIDComboBox_SelectedValueChanged")
    Catch ex As Exception
        _cfg.SetAbortAndClose(ex,,,,, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxGift_FromCorp\TaxGift_FromCorp.Editor\BusinessLogic.vb", "GiftCorpTypeIDComboBox_SelectedValueChanged")
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        Else

        End If
      End Try
    End Sub

    ''' <summary>
    ''' Same pattern as above; the gift date is required by Main_IsValid.
    ''' </summary>
    Public Sub GiftDateDatePicker_ValueChanged(sender As System.Object, e As System.EventArgs)

       Try
        With _cfg.Fields
          _cfg.DataBinder.IsDirty = True
          'refresh control permissions
          Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ValueChanged)
        End With
      Catch s As ScreenDataException
        _cfg.SetAbortAndClose(s, s.Message, s.ParameterText, s.UserErrorMessage,, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxGift_FromCorp\TaxGift_FromCorp.Editor\BusinessLogic.vb", "GiftDateDatePicker_ValueChanged")
    Catch ex As Exception
        _cfg.SetAbortAndClose(ex,,,,, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxGift_FromCorp\TaxGift_FromCorp.Editor\BusinessLogic.vb", "GiftDateDatePicker_ValueChanged")
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        Else

        End If
      End Try
    End Sub

    ''' <summary>
    ''' Same pattern as above; the description is required by Main_IsValid.
    ''' </summary>
    Public Sub GiftDescTextBox_TextChanged(sender As System.Object, e As System.EventArgs)

       Try
        With _cfg.Fields
          _cfg.DataBinder.IsDirty = True
          'refresh control permissions
          Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ValueChanged)
        End With
      Catch s As ScreenDataException
        _cfg.SetAbortAndClose(s, s.Message, s.ParameterText, s.UserErrorMessage,, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxGift_FromCorp\TaxGift_FromCorp.Editor\BusinessLogic.vb", "GiftDescTextBox_TextChanged")
    Catch ex As Exception
        _cfg.SetAbortAndClose(ex,,,,, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxGift_FromCorp\TaxGift_FromCorp.Editor\BusinessLogic.vb", "GiftDescTextBox_TextChanged")
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        Else

        End If
      End Try
    End Sub

    ''' <summary>
    ''' Same pattern as above, but Main_IsValid never checks this reason text, so it may be left
    ''' empty when saving.
    ''' </summary>
    Public Sub GiftReasonTextTextBox_TextChanged(sender As System.Object, e As System.EventArgs)

       Try
        With _cfg.Fields
          _cfg.DataBinder.IsDirty = True
          'refresh control permissions
          Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ValueChanged)
        End With
      Catch s As ScreenDataException
        _cfg.SetAbortAndClose(s, s.Message, s.ParameterText, s.UserErrorMessage,, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxGift_FromCorp\TaxGift_FromCorp.Editor\BusinessLogic.vb", "GiftReasonTextTextBox_TextChanged")
    Catch ex As Exception
        _cfg.SetAbortAndClose(ex,,,,, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxGift_FromCorp\TaxGift_FromCorp.Editor\BusinessLogic.vb", "GiftReasonTextTextBox_TextChanged")
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        Else

        End If
      End Try
    End Sub

    ''' <summary>
    ''' Same pattern as above; the to/from text is required by Main_IsValid.
    ''' </summary>
    Public Sub GiftToFromTextTextBox_TextChanged(sender As System.Object, e As System.EventArgs)

       Try
        With _cfg.Fields
          _cfg.DataBinder.IsDirty = True
          'refresh control permissions
          Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ValueChanged)
        End With
      Catch s As ScreenDataException
        _cfg.SetAbortAndClose(s, s.Message, s.ParameterText, s.UserErrorMessage,, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxGift_FromCorp\TaxGift_FromCorp.Editor\BusinessLogic.vb", "GiftToFromTextTextBox_TextChanged")
    Catch ex As Exception
        _cfg.SetAbortAndClose(ex,,,,, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxGift_FromCorp\TaxGift_FromCorp.Editor\BusinessLogic.vb", "GiftToFromTextTextBox_TextChanged")
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        Else

        End If
      End Try
    End Sub

    ''' <summary>
    ''' Same pattern as above. This combo is also locked by three separate rules in RefreshState.
    ''' </summary>
    Public Sub TSJTypeIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

       Try
        With _cfg.Fields
          _cfg.DataBinder.IsDirty = True
          'refresh control permissions
          Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ValueChanged)
        End With
      Catch s As ScreenDataException
        _cfg.SetAbortAndClose(s, s.Message, s.ParameterText, s.UserErrorMessage,, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxGift_FromCorp\TaxGift_FromCorp.Editor\BusinessLogic.vb", "TSJTypeIDComboBox_SelectedValueChanged")
    Catch ex As Exception
        _cfg.SetAbortAndClose(ex,,,,, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxGift_FromCorp\TaxGift_FromCorp.Editor\BusinessLogic.vb", "TSJTypeIDComboBox_SelectedValueChanged")
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        Else

        End If
      End Try
    End Sub

    ''' <summary>
    ''' Sets the modal permission layer, which is separate from the state permission layer in
    ''' RefreshState. Save is enabled only when the record is dirty and Main_IsValid passes. For
    ''' example, a fully filled record with no edits has IsDirty False, so Save stays disabled.
    ''' Cancel is always enabled, and Delete is enabled only for a record that already has a
    ''' TaxGiftID.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

      With _cfg.Fields


        Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
        Dim requiredFieldsComplete As Boolean = True

        If Main_IsValid() = False Then requiredFieldsComplete = False

        If isDirty <> Main_RefreshControlPermissions_LastIsDirtySetting Then Main_RefreshControlPermissions_LastIsDirtySetting = isDirty

        ' Both conditions must hold; a valid but unchanged record, or a changed but incomplete
        ' one, leaves Save disabled.
        If isDirty AndAlso requiredFieldsComplete Then
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        If isDirty Then
          ' The ampersand makes C the mnemonic key. When the record is clean, the button's default
          ' caption comes back.
          .MainCancelButton.Caption = "&Cancel"
        Else
          .MainCancelButton.ResetCaption()
        End If
        ' Not tied to dirty or valid state, so the user can always leave the dialog.
        .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

        ' A record with no TaxGiftID has not been stored yet, so there is nothing to delete.
        If .TaxGiftID Is Nothing Then
          .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        Else
          .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        End If

      End With

    End Sub

    Private Main_RefreshControlPermissions_LastIsDirtySetting As Boolean

    ''' <summary>
    ''' Returns False at the first required value that is Nothing, and True only if all eight are
    ''' present. It tests for Nothing only, so whatever a control reports for blank input decides
    ''' whether blank passes.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
      With _cfg.Fields

      If .TaxReturnID Is Nothing Then Return False
        If .CurrencyIDComboBox.SelectedValue Is Nothing Then Return False
        If .GiftAmtTextBox.Value Is Nothing Then Return False
        If .GiftCorpTypeIDComboBox.SelectedValue Is Nothing Then Return False
        If .GiftDateDatePicker.Value Is Nothing Then Return False
        If .GiftDescTextBox.Value Is Nothing Then Return False
        If .GiftToFromTextTextBox.Value Is Nothing Then Return False
        If .TSJTypeIDComboBox.SelectedValue Is Nothing Then Return False
      Return True
      End With
    End Function

    ''' <summary>
    ''' The first two arguments say whether the gift is new or already stored. The last three
    ''' compare the cached return values with True, True and 1 through GeneralHelpers.ExactMatch.
    ''' RefreshState reads the results as TaxReturnStatusID_IsFinal, InclSpouse_IsNo and
    ''' VersionNoEquals1.
    ''' </summary>
    Protected Function GetState() As State

      With _cfg.Fields

        Return New State(.TaxGiftID Is Nothing, _
                         .TaxGiftID IsNot Nothing, _
                          GeneralHelpers.ExactMatch(.InclSpouse_IsNo, (True)), GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, (True)), GeneralHelpers.ExactMatch(.VersionNo, (1)))

      End With

    End Function

    ''' <summary>
    ''' Runs in three steps: reset every managed control's state permission, apply the read-only
    ''' rules, then push the result to the controls. Resetting first matters: without it, a control
    ''' locked for an earlier final return would stay locked after switching to a return that is not
    ''' final. MainCancelButton is never touched here, so state rules cannot lock Cancel.
    ''' </summary>
    Public Sub RefreshState()

      Try

        With _cfg.Fields

          ' The snapshot is taken before the rules below read it, so all rules see the same
          ' values.
          _currentState = GetState()

          .MainSaveButton.ControlPermissions.ResetState()
          .MainDeleteButton.ControlPermissions.ResetState()
          .CurrencyIDComboBox.ControlPermissions.ResetState()
          .GiftAmtTextBox.ControlPermissions.ResetState()
          .GiftCorpTypeIDComboBox.ControlPermissions.ResetState()
          .GiftDateDatePicker.ControlPermissions.ResetState()
          .GiftDescTextBox.ControlPermissions.ResetState()
          .GiftReasonTextTextBox.ControlPermissions.ResetState()
          .GiftToFromTextTextBox.ControlPermissions.ResetState()
          .TSJTypeIDComboBox.ControlPermissions.ResetState()

          ' A final return locks all seven editable inputs other than the TSJ combo, which is
          ' handled below.
          If _currentState.TaxReturnStatusID_IsFinal = True Then .CurrencyIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
          If _currentState.TaxReturnStatusID_IsFinal = True Then .GiftAmtTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
          If _currentState.TaxReturnStatusID_IsFinal = True Then .GiftCorpTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
          If _currentState.TaxReturnStatusID_IsFinal = True Then .GiftDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
          If _currentState.TaxReturnStatusID_IsFinal = True Then .GiftDescTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
          If _currentState.TaxReturnStatusID_IsFinal = True Then .GiftReasonTextTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
          If _currentState.TaxReturnStatusID_IsFinal = True Then .GiftToFromTextTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
          ' Three independent rules lock this combo, and none of them sets it back, so any one is
          ' enough. For example, a return that is not final with VersionNo 1 still leaves the
          ' combo read-only.
          If _currentState.InclSpouse_IsNo = True Then .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
          If _currentState.TaxReturnStatusID_IsFinal = True Then .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
          If _currentState.VersionNoEquals1 = True Then .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
          ' A final return also locks Save and Delete, on top of their modal enable or disable.
          If _currentState.TaxReturnStatusID_IsFinal = True Then
            .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
            .MainDeleteButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
          End If

          ' Nothing changes on screen until these calls push the combined permission to each
          ' control.
          .CurrencyIDComboBox.ControlPermissions.ApplyPermissionType()
          .GiftAmtTextBox.ControlPermissions.ApplyPermissionType()
          .GiftCorpTypeIDComboBox.ControlPermissions.ApplyPermissionType()
          .GiftDateDatePicker.ControlPermissions.ApplyPermissionType()
          .GiftDescTextBox.ControlPermissions.ApplyPermissionType()
          .GiftReasonTextTextBox.ControlPermissions.ApplyPermissionType()
          .GiftToFromTextTextBox.ControlPermissions.ApplyPermissionType()
          .TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()

          .MainSaveButton.ControlPermissions.ApplyPermissionType()
          .MainDeleteButton.ControlPermissions.ApplyPermissionType()

        End With

      Catch s As ScreenDataException

        _cfg.SetAbortAndClose(s, s.Message, s.ParameterText, s.UserErrorMessage,, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxGift_FromCorp\TaxGift_FromCorp.Editor\BusinessLogic.vb", "RefreshState")

      Catch ex As Exception

        _cfg.SetAbortAndClose(ex,,,,, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxGift_FromCorp\TaxGift_FromCorp.Editor\BusinessLogic.vb", "RefreshState")

      Finally

        If _cfg.IsAbortAndClose Then

          MainForm.ScreenCriticalError(_cfg)
        Else

        End If

      End Try

    End Sub

    ''' <summary>
    ''' Checks the button's current permission again because the keyboard shortcut reaches this
    ''' handler directly. Main_PreSave gates the save, and Main_Save reports success. After success,
    ''' the dialog either closes with OK, reloads the saved record, or resets through the second
    ''' block below.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

      'NOTE: The following variable is only required if logic is implemented to prevent saving if not all required controls are populated.
      Dim requiredFieldsAreComplete As Boolean = True

      With _cfg.Fields

        If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
          ' When Main_PreSave returns False, nothing is saved and nothing is refreshed; any
          ' message to the user comes from the binder.
          If _cfg.DataBinder.Main_PreSave Then

            Dim result As Boolean = _cfg.DataBinder.Main_Save()

            If result And requiredFieldsAreComplete Then
              ' Setting DialogResult on a form shown as a modal dialog closes it.
              If _cfg.IsCloseOnSave Then
                _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
              ElseIf _cfg.IsResetOnSave = False Then

                ' Clearing IsInitialised before Refresh makes the screen load again, not just
                ' repaint.
                _cfg.IsInitialised = False
                ' Copies the current TaxGiftID into the spawn parameters, so the refreshed screen
                ' opens on this record, including one that was only just inserted.
                _cfg.SpawnParameters.TaxGiftID = .TaxGiftID
                _cfg.Refresh()

              End If
            End If

            ' Resets without setting a TaxGiftID. When both IsCloseOnSave and IsResetOnSave are
            ' set, this block still runs after DialogResult has been set to OK above.
            If result And requiredFieldsAreComplete AndAlso _cfg.IsResetOnSave Then
              _cfg.IsInitialised = False
              _cfg.Refresh()
            End If


          End If  'end beforesave check
        End If ' end screen permissions check

      End With

    End Sub

    ''' <summary>
    ''' Closes straight away with Cancel. It does not check IsDirty or ask the user, so unsaved
    ''' edits are dropped.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)

      With _cfg.Fields

        _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
        _cfg.DialogForm.Close()

      End With

    End Sub

    Public Sub DeleteButton_Click(sender As Object, e As EventArgs)

      With _cfg.Fields


        ' Nothing happens unless the user answers Yes.
        If RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = System.Windows.Forms.DialogResult.Yes Then
          ' The dialog closes with OK only when Delete returns True; if it returns False, the
          ' dialog stays open.
          If _cfg.DataBinder.Delete Then _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
        End If

      End With

    End Sub

  End Class
End Namespace
