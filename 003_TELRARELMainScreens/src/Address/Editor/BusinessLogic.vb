' Handles the address editor's keyboard shortcuts, field changes and button clicks, reaching the
' fields, data binder and dialog form through the Configuration passed to the constructor. Field
' handlers mark the binder dirty and recompute button permissions with
' Main_RefreshControlPermissions. Country and postcode changes also call RefreshState, which
' rebuilds a State snapshot from the fields and turns dependent controls on or off. Most handlers
' catch exceptions and record them with SetAbortAndClose, then in Finally pass control to
' ScreenCriticalError whenever the abort flag is set. Save, cancel and delete set the dialog
' result, and a save may instead reinitialise and refresh the screen.
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common

Namespace Address.Editor
Public Class BusinessLogic

  Private ReadOnly _cfg As Configuration
  ''' <summary>
  ''' Snapshot from the last RefreshState call; it is Nothing until RefreshState has run at least
  ''' once, and CurrentState returns it as is.
  ''' </summary>
  Private _currentState As State

  Friend ReadOnly Property CurrentState As State
    Get
      Return _currentState
    End Get
  End Property

  '========================================================================================
  '= Inheritable BusinessLogic Class Event Handlers ======================================
  '========================================================================================

  Public Sub New(Config As Configuration)
    _cfg = Config
  End Sub

  Public Sub Main_ExtPostcodeMapButton_Click(sender As Object, e As EventArgs)
    MainFormHelpers.ViewItem(_cfg.Fields.PostcodeUrl)
  End Sub


  '========================================================================================
  '= Shortcut handler ====================================================================
  '========================================================================================

  Public Sub KeyDown(e As KeyEventArgs)

    Try
      With _cfg
        ' Select Case True runs only the first case whose condition holds. F7 and F8 differ only
        ' in the Boolean passed to SelectNextControl, and F12 and F11 only highlight their
        ' buttons, while Alt+S and Alt+C run the handlers.
        Select Case True
          Case e.KeyCode = Keys.F7
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

          Case e.KeyCode = Keys.F8
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

          Case e.KeyCode = Keys.F12
            _cfg.Fields.MainSaveButton.Highlight()
          ' Alt+S saves only when the save button is Editable, the same gate MainSaveButton_Click
          ' checks itself. The button is selected first, then its handler is called with Nothing
          ' for sender and arguments, which that handler never reads.
          Case (e.Alt And e.KeyCode = Keys.S)
            With .Fields
              If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
                .MainSaveButton.Select()
                _cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
              End If
            End With

          Case e.KeyCode = Keys.F11
            _cfg.Fields.MainCancelButton.Highlight()
          Case (e.Alt And e.KeyCode = Keys.C)
            With .Fields
              ' Unlike the save shortcut, CancelButton_Click has no permission check of its own,
              ' so this Editable test is the only gate on the Alt+C path.
              If .MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
                .MainCancelButton.Select()
                _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
              End If
            End With

        End Select
      End With

    Catch sdex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then TELRAREL.Main.MainForm.ScreenCriticalError(_cfg)
    End Try

  End Sub

  '========================================================================================
  '= Event Handlers ======================================================================
  '========================================================================================

  Public Sub CountryIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
    Try
      With _cfg.Fields

        ' Between them, the paired checks clear the county and the US state on every country
        ' change, whether or not a country is now selected.
        If Not .CountryIDComboBox.SelectedValue.HasValue Then
          .CountyTextBox.Value = Nothing
        End If

        If .CountryIDComboBox.SelectedValue.HasValue Then
          .CountyTextBox.Value = Nothing
        End If

        If Not .CountryIDComboBox.SelectedValue.HasValue Then
          .USStateIDComboBox.SelectedValue = Nothing
        End If

        If .CountryIDComboBox.SelectedValue.HasValue Then
          .USStateIDComboBox.SelectedValue = Nothing
        End If

        ' Order matters: the dirty flag must be set before permissions are recomputed, and
        ' RefreshState then rebuilds the state, because the country decides which of county and US
        ' state is disabled.
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(Nothing)
        RefreshState()

      End With

    Catch sdex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)

    Finally
      If _cfg.IsAbortAndClose Then TELRAREL.Main.MainForm.ScreenCriticalError(_cfg)

    End Try

  End Sub

  ''' <summary>
  ''' County, street, town and US state do not feed GetState, so their handlers only mark the binder
  ''' dirty and recompute buttons, without calling RefreshState.
  ''' </summary>
  Public Sub CountyTextBox_TextChanged(sender As Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(Nothing)
      End With

    Catch sdex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)

    Finally
      If _cfg.IsAbortAndClose Then TELRAREL.Main.MainForm.ScreenCriticalError(_cfg)

    End Try

  End Sub

  Public Sub PostCodeTextBox_TextChanged(sender As Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(Nothing)
        ' Postcode emptiness feeds the HasNoPostCode state, so this handler also rebuilds the
        ' state.
        RefreshState()
      End With

    Catch sdex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)

    Finally
      If _cfg.IsAbortAndClose Then TELRAREL.Main.MainForm.ScreenCriticalError(_cfg)

    End Try

  End Sub

  Public Sub StreetAddressTextBox_TextChanged(sender As Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(Nothing)
      End With

    Catch sdex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)

    Finally
      If _cfg.IsAbortAndClose Then TELRAREL.Main.MainForm.ScreenCriticalError(_cfg)

    End Try

  End Sub

  Public Sub TownTextBox_TextChanged(sender As Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(Nothing)
      End With

    Catch sdex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)

    Finally
      If _cfg.IsAbortAndClose Then TELRAREL.Main.MainForm.ScreenCriticalError(_cfg)

    End Try

  End Sub

  Public Sub USStateIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(Nothing)
      End With

    Catch sdex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)

    Finally
      If _cfg.IsAbortAndClose Then TELRAREL.Main.MainForm.ScreenCriticalError(_cfg)

    End Try

  End Sub

  ''' <summary>
  ''' Sets modal permission types from the dirty flag and Main_IsValid. Save becomes Editable only
  ''' when the data is both dirty and valid, so a dirty form with no town leaves save Disabled.
  ''' </summary>
  Public Sub Main_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)

    ' A Static local keeps its value between calls on this instance and starts False. The map
    ' button is therefore touched only when dirtiness changes: going clean to dirty sets it
    ' Enabled, and going back to clean sets it Editable.
    Static lastIsDirty As Boolean

    With _cfg.Fields
      Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
      Dim isValid As Boolean = True

      If Not Main_IsValid() Then isValid = False

      If isDirty <> lastIsDirty Then
        lastIsDirty = isDirty

        Dim dirtyControlPermissionType As PermissionType
        If isDirty Then
          dirtyControlPermissionType = PermissionType.Enabled
        Else
          dirtyControlPermissionType = PermissionType.Editable
        End If
        .Main_ExtPostcodeMapButton.ControlPermissions.ModalPermissionType = dirtyControlPermissionType

      End If

      If isDirty AndAlso isValid Then
        .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
      Else
        .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
      End If

      ' The cancel caption switches to "&Cancel" while there are unsaved changes and is reset
      ' otherwise. Either way, this method leaves Cancel Editable.
      If Not isDirty Then
        .MainCancelButton.ResetCaption()
      Else
        .MainCancelButton.Caption = "&Cancel"
      End If
      .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Editable

      ' Delete is Editable only for an existing address, one with an AddressID, and only Enabled
      ' for a new one.
      If .AddressID.HasValue Then
        .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
      Else
        .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
      End If

    End With

  End Sub

  ''' <summary>
  ''' Used both for save permission and by nothing else shown. Country must be selected, and street
  ''' and town must not be Nothing.
  ''' </summary>
  Public Function Main_IsValid() As Boolean
    With _cfg.Fields
      If Not .CountryIDComboBox.SelectedValue.HasValue Then Return False
      If .StreetAddressTextBox.Value Is Nothing Then Return False
      If .TownTextBox.Value Is Nothing Then Return False

      Return True
    End With

  End Function


  ''' <summary>
  ''' The first argument is true for a new address and the fourth for an existing one. With no
  ''' country selected, both the second and third arguments are true; otherwise they follow the
  ''' row's ISNOTUS and ISUS flags, each needing an exact True.
  ''' </summary>
  Protected Function GetState() As State
    With _cfg.Fields
      Return New State(Not .AddressID.HasValue,
                       (Not .CountryIDComboBox.SelectedValue.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(.CountryIDComboBox.SelectedDataRow.Field(Of Boolean)(DAL.Silos.Country.Fields.ISNOTUS), True)),
                       (Not .CountryIDComboBox.SelectedValue.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(.CountryIDComboBox.SelectedDataRow.Field(Of Boolean)(DAL.Silos.Country.Fields.ISUS), True)),
                       .AddressID.HasValue,
                       .PostCodeTextBox.Value Is Nothing)
    End With
  End Function
  ''' <summary>
  ''' Resets every listed control's state permission, applies the rules for the new state, then
  ''' calls ApplyPermissionType on each. Without the reset, a county disabled for a US country would
  ''' stay disabled after switching to a non-US one. The cancel button is not handled here.
  ''' </summary>
  Public Sub RefreshState()
    Try
      With _cfg.Fields

        'Refresh state/rules based on current field values
        _currentState = GetState()

        'Reset permissions
        .MainSaveButton.ControlPermissions.ResetState()
        .MainDeleteButton.ControlPermissions.ResetState()
        .CountyTextBox.ControlPermissions.ResetState()
        .USStateIDComboBox.ControlPermissions.ResetState()
        .Main_ExtPostcodeMapButton.ControlPermissions.ResetState()
        ' The other inputs have no rule, so their state lifts their read-only design look.
        .CountryIDComboBox.ControlPermissions.ResetState()
        .PostCodeTextBox.ControlPermissions.ResetState()
        .StreetAddressTextBox.ControlPermissions.ResetState()
        .TownTextBox.ControlPermissions.ResetState()

        'Adjust permissions based on state
        If _currentState.CountryID_IsUS Then .CountyTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If _currentState.CountryID_IsNotUS Then .USStateIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled

        ' A new address and a missing postcode each set the map button to Enabled rather than
        ' Editable, so either condition alone is enough.
        If _currentState.Add Then
          .Main_ExtPostcodeMapButton.ControlPermissions.StatePermissionType = PermissionType.Enabled
        End If

        If _currentState.HasNoPostCode Then
          .Main_ExtPostcodeMapButton.ControlPermissions.StatePermissionType = PermissionType.Enabled
        End If

        'apply permissions for potentially changed state
        .CountryIDComboBox.ControlPermissions.ApplyPermissionType()
        .PostCodeTextBox.ControlPermissions.ApplyPermissionType()
        .StreetAddressTextBox.ControlPermissions.ApplyPermissionType()
        .TownTextBox.ControlPermissions.ApplyPermissionType()
        .CountyTextBox.ControlPermissions.ApplyPermissionType()
        .USStateIDComboBox.ControlPermissions.ApplyPermissionType()
        .Main_ExtPostcodeMapButton.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
        .MainDeleteButton.ControlPermissions.ApplyPermissionType()

      End With

    Catch sdex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)

    Finally
      If _cfg.IsAbortAndClose Then TELRAREL.Main.MainForm.ScreenCriticalError(_cfg)

    End Try
  End Sub

  '========================================================================================
  '= Main Button Event Handlers ==========================================================
  '========================================================================================

  Public Sub MainSaveButton_Click(sender As Object, e As System.EventArgs)
    ' Exits without saving unless the save button is Editable and Main_PreSave returns True.
    Dim isValid As Boolean = True

    With _cfg.Fields
      If .MainSaveButton.ControlPermissions.CurrentPermissionType <> RalnoRo.WinForms.Security.PermissionType.Editable Then
        Exit Sub
      Else
        If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub
      End If

      'always save the current record
      Dim isSaveOK As Boolean = _cfg.DataBinder.Main_Save

      ' Example: with IsCloseOnSave and IsResetOnSave both True, the dialog result is set to OK
      ' and the reset refresh below still runs.
      If isSaveOK And isValid Then
        If _cfg.IsCloseOnSave Then
          _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK
        ElseIf Not _cfg.IsResetOnSave Then
          ' Clearing IsInitialised before Refresh, and passing the current AddressID into the
          ' spawn parameters, makes the refresh start from that record.
          _cfg.IsInitialised = False
          _cfg.SpawnParameters.AddressID = .AddressID
          _cfg.Refresh()
        End If
      End If

      ' The reset path refreshes without updating SpawnParameters.AddressID.
      If isSaveOK And isValid AndAlso _cfg.IsResetOnSave Then
        _cfg.IsInitialised = False
        _cfg.Refresh()
      End If

    End With

  End Sub

  Public Sub CancelButton_Click(sender As Object, e As System.EventArgs)
    With _cfg.Fields
      ' Sets Cancel and also closes the form explicitly, whereas delete and save only set OK.
      _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.Cancel
      _cfg.DialogForm.Close()
    End With
  End Sub

  Public Sub DeleteButton_Click(sender As Object, e As System.EventArgs)
    With _cfg.Fields

      ' The delete flow stops here if Delete_Action returns False; only a True result sets the
      ' dialog result to OK.
      If Not _cfg.BusinessLogic.Delete_Action() Then Exit Sub

      _cfg.DialogForm.DialogResult = DialogResult.OK

    End With
  End Sub
  ''' <summary>
  ''' Clears the AddressID field and returns True.
  ''' </summary>
  Friend Function [Delete_Action]() As Boolean
    With _cfg.Fields
      .AddressID = Nothing
    End With
    Return True
  End Function


End Class
End Namespace
