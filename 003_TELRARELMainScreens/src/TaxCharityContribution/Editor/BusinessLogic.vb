' Runs the editor screen for one charity contribution record. Each field edit marks the data
' binder dirty and recomputes which of the save, cancel and delete buttons may act. Save, cancel
' and delete go through the data binder and the dialog form. All shared state sits in the
' configuration object given to the constructor, and every method reaches fields, binder and
' dialog through it. Most handlers route exceptions to SetAbortAndClose and, in Finally, raise a
' screen critical error whenever the abort flag is set.
Imports RalnoRo.WinForms.Layout.Screens
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Extensions
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Interfaces
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports TELRAREL.Main.Screens.Address.Editor
Imports Security = RalnoRo.WinForms.Security
Imports Helpers = RalnoRo.WinForms.Helpers

Namespace TaxCharityContribution.Editor

Public Class BusinessLogic

  ''' <summary>
  ''' Assigned only in the constructor; every method dereferences it, so it must not be Nothing.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  ''' <summary>
  ''' Written only by RefreshState through the backing field, so it reads Nothing until RefreshState
  ''' has run once.
  ''' </summary>
  Friend ReadOnly Property CurrentState As State

  Public Sub New(ByVal config As Configuration)
    _cfg = config
  End Sub

#Region "BusinessLogic Main Functions"

#Region "Main_Overrides"

#Region "Must_Override"

#End Region

  Public Sub MAIN_EDITADDRESSBUTTON_Click(sender As Object, e As EventArgs)
    With _cfg.Fields

      ' Opens the address editor modally on the current CharityAddressID, which has no value for a
      ' new record, with IsUS set to True.
      Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(TELRAREL.Main.Screens.Address.Editor.Configuration), New TELRAREL.Main.Screens.Address.Editor.SpawnParameters() With {.AddressID = _cfg.Fields.CharityAddressID, .IsUS = True})
      ' The returned fields are read before the result is checked, but they are only used when the
      ' dialog was not cancelled.
      Dim Fields As TELRAREL.Main.Screens.Address.Editor.Fields = result.Fields
      If Not result.Result = System.Windows.Forms.DialogResult.Cancel Then
        .CharityAddressID = Fields.AddressID
        ' Calling the address handler directly reloads the displayed full address for the new ID.
        ' The next two steps mark the record dirty and recompute the buttons, so save can become
        ' enabled.
        _cfg.BusinessLogic.CharityAddressID_TextChanged(sender, e)
        _cfg.DataBinder.IsDirty = True
        _cfg.BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.None, Nothing)
      End If
    End With
  End Sub

#End Region

#Region "Event Handlers"

  ''' <summary>
  ''' Select Case True tests each Case as a Boolean in order, and the first match wins. F7 and F8
  ''' move focus backward and forward, while F12 and F11 only highlight a button. Alt+S and Alt+C
  ''' act only when that button currently has Write permission, which is the state set by
  ''' Main_RefreshControlPermissions.
  ''' </summary>
  Public Sub KeyDown(ByVal e As KeyEventArgs)
    Try
      With _cfg
        Select Case True
          'Control Tabbing Needs to be Processed for all screens.
          Case e.KeyCode = Keys.F7
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl(), False)
          Case e.KeyCode = Keys.F8
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl(), True)
          Case e.KeyCode = Keys.F12
            _cfg.Fields.MainSaveButton.Highlight()
          Case e.Alt And e.KeyCode = Keys.S
            If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Write Then
              _cfg.Fields.MainSaveButton.Select()
              .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
            End If
          Case e.KeyCode = Keys.F11
            _cfg.Fields.MainCancelButton.Highlight()
          Case e.Alt And e.KeyCode = Keys.C
            If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Write Then
              _cfg.Fields.MainCancelButton.Select()
              .BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If

        End Select
      End With
    Catch ex As TELRAREL.Common.Structures.ScreenDataException
      ' A ScreenDataException passes its parameter text and user message through; any other
      ' exception passes only itself.
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      ' Runs whether or not an exception was caught, so the critical error is shown once the abort
      ' flag is set.
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  Public Sub CharityAddressID_TextChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        ' With no address ID the text is cleared; otherwise the address record is fetched and its
        ' full address column is read as a single string.
        If .CharityAddressID.HasValue Then
          .CharityFullAddressTextBox.Value = RENNONOR.DataLayer.Address.Get(.CharityAddressID, Nothing).GetSingleValue(Of String)(Common.DAL.Silos.Address.Fields.FULLADDRESS, True)
        Else
          .CharityFullAddressTextBox.Value = Nothing
        End If
      End With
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
  ''' This handler and the five after it share one pattern: mark the binder dirty, then recompute
  ''' the buttons. None of them checks the entered value itself; that is left to Main_IsValid.
  ''' </summary>
  Public Sub CharityNameTextBox_TextChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.None, Nothing)
      End With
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

  Public Sub CostAmtTextBox_TextChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.None, Nothing)
      End With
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

  Public Sub DonationDateDatePicker_ValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.None, Nothing)
      End With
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

  Public Sub FairMarketValueTextBox_TextChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.None, Nothing)
      End With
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

  Public Sub NotesTextBox_TextChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.None, Nothing)
      End With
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

  Public Sub PropertyAcquiredDateDatePicker_ValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.None, Nothing)
      End With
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

#End Region

#Region "Main_RefreshControlPermissions"

  ''' <summary>
  ''' Save gets Write only when the record is both dirty and valid. For example, a dirty record with
  ''' no donation date gets Null, so save stays disabled. Cancel always gets Write; its caption is
  ''' reset when the record is clean and set to "&amp;Cancel" when dirty. Delete gets Write only
  ''' when the record already has an ID.
  ''' </summary>
  Public Sub Main_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)
    ' A Static local keeps its value between calls on the same instance; it is updated to match
    ' the current dirty flag whenever the two differ.
    Static LastIsDirty As Boolean
    With _cfg.Fields
      Dim IsDirty As Boolean = _cfg.DataBinder.IsDirty
      Dim IsValid As Boolean = True
      If Not Main_IsValid() Then
        IsValid = False
      End If
      If IsDirty <> LastIsDirty Then
        LastIsDirty = IsDirty
      End If
      If IsDirty AndAlso IsValid Then
        .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Write
      Else
        .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Null
      End If
      If Not IsDirty Then
        .MainCancelButton.ResetCaption()
      Else
        .MainCancelButton.Caption = "&Cancel"
      End If
      .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Write
      If .TaxCharityContributionID.HasValue Then
        .MainDeleteButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Write
      Else
        .MainDeleteButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Null
      End If
    End With
  End Sub

#End Region

#Region "Main_IsValid"

  ''' <summary>
  ''' Returns False at the first required value that is missing. It checks presence only, not ranges
  ''' or formats, so a zero cost still passes.
  ''' </summary>
  Public Function Main_IsValid() As Boolean
    With _cfg.Fields
      If Not .CharityAddressID.HasValue Then Return False
      If Not .TaxReturnID.HasValue Then Return False
      If .CharityNameTextBox.Value Is Nothing Then Return False
      If .CostAmtTextBox.Value Is Nothing Then Return False
      If Not .DonationDateDatePicker.Value.HasValue Then Return False
      If .FairMarketValueTextBox.Value Is Nothing Then Return False
      If Not .PropertyAcquiredDateDatePicker.Value.HasValue Then Return False
      Return True
    End With
  End Function

#End Region

#Region "State"

  ''' <summary>
  ''' The first argument is True for a new record with no ID and the second for an existing one, so
  ''' exactly one of the two is True.
  ''' </summary>
  Protected Function GetState() As State
    With _cfg.Fields
      Return New State(Not .TaxCharityContributionID.HasValue,
                       .TaxCharityContributionID.HasValue)
    End With
  End Function

  ''' <summary>
  ''' Stores the new state, then resets and reapplies permissions on the save and delete buttons
  ''' only; the cancel button is left unchanged.
  ''' </summary>
  Public Sub RefreshState()
    Try
      With _cfg.Fields
        'Get State
        _CurrentState = GetState()
        'Reset Permissions
        .MainSaveButton.ControlPermissions.ResetState()
        .MainDeleteButton.ControlPermissions.ResetState()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
        .MainDeleteButton.ControlPermissions.ApplyPermissionType()
      End With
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

#End Region


#Region "DataBinding Functions"
#End Region

#Region "ADO"
#End Region

#Region "Transaction Tile"
#End Region

  ''' <summary>
  ''' The Write check matters because KeyDown calls this method directly with Nothing arguments.
  ''' Main_Save runs only after Main_PreSave succeeds. Success is never changed from True, so both
  ''' branches depend on SaveResult alone. If both IsCloseOnSave and IsResetOnSave are set, the
  ''' dialog result becomes OK and the screen is also refreshed.
  ''' </summary>
  Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
    Dim Success As Boolean = True
    With _cfg.Fields
      If .MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Write Then
        If _cfg.DataBinder.Main_PreSave() Then
          Dim SaveResult As Boolean = _cfg.DataBinder.Main_Save()

          If SaveResult And Success Then
            If _cfg.IsCloseOnSave Then
              _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
            ElseIf Not _cfg.IsResetOnSave Then
              _cfg.IsInitialised = False
              ' Copies the current record ID into the spawn parameters so that Refresh reloads the
              ' record just saved instead of the one first opened.
              _cfg.SpawnParameters.TaxCharityContributionID = .TaxCharityContributionID
              _cfg.Refresh()
            End If
          End If
          If SaveResult And Success Then
            If _cfg.IsResetOnSave Then
              ' Clearing IsInitialised before Refresh makes the screen reinitialise from its spawn
              ' parameters, which are left as they were.
              _cfg.IsInitialised = False
              _cfg.Refresh()
            End If
          End If
        End If
      End If
    End With
  End Sub

  ''' <summary>
  ''' Closes with a Cancel result and no confirmation prompt, even when the record is dirty.
  ''' </summary>
  Public Sub CancelButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields

      _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
      _cfg.DialogForm.Close()
    End With
  End Sub

  ''' <summary>
  ''' Sets OK only after the user confirms and the binder reports a successful delete; a failed
  ''' delete leaves the dialog open.
  ''' </summary>
  Public Sub DeleteButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      'Delete
      If Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = System.Windows.Forms.DialogResult.Yes Then
        If _cfg.DataBinder.Delete() Then
          _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
        End If
      End If
    End With
  End Sub

#End Region

End Class

End Namespace
