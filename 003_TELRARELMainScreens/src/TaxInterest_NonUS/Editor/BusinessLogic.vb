' Runs a non-US tax interest editor screen: it handles keystrokes, field edits, validation and the
' save, cancel and delete toolbar actions, and it turns the record's state into control
' permissions. Each field change handler marks the data binder dirty and calls
' Main_RefreshControlPermissions. That method uses Main_IsValid to decide whether Save may be
' written and sets the modal permissions of the toolbar buttons. RefreshState takes a snapshot of
' the field flags through GetState, then sets read-only state permissions on the edit controls and
' applies them. All work goes through the shared _cfg object, which holds the fields, the data
' binder, the dialog form and the abort flag. Most handlers route exceptions to
' _cfg.SetAbortAndClose and report them in Finally through MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common.Constants
Imports Telerik.WinControls.UI
Imports ET = TELRAREL.Common.Logic.Entities
Imports EU = TELRAREL.Common.DAL.Units
Imports TELRAREL.Common
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Namespace TaxInterest_NonUS.Editor
    ''' <summary>
    ''' Holds no screen data of its own apart from the last State snapshot; every other value is
    ''' read from or written to the Configuration it is given.
    ''' </summary>
    Public Class BusinessLogic
        ''' <summary>
        ''' Gives access to the screen's fields, data binder, dialog form, spawn parameters and
        ''' abort flag; each method in this class depends on it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Assigned only by RefreshState, so it stays Nothing until RefreshState has run once.
        ''' </summary>
        Private _currentState As State

        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property


#Region " Constructors "

        ''' <summary>
        ''' Only stores the configuration; no state is computed here, so CurrentState returns
        ''' Nothing until RefreshState is called.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

#End Region

#Region " Base BusinessLogic functions "

        ''' <summary>
        ''' Handles only the keys below, and only the first one that matches, because each branch
        ''' ends with Exit Sub; every other key passes through without effect.
        ''' </summary>
        Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
            Try
                With _cfg
                    If e.KeyCode = Windows.Forms.Keys.F7 Then
                        ' F7 and F8 both start from the active control and differ only in the
                        ' Boolean passed to SelectNextControl: False for F7, True for F8.
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                        Exit Sub
                    End If
                    If e.KeyCode = Windows.Forms.Keys.F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                        Exit Sub
                    End If
                    'Save keys
                    'F12 will trigger the highlight effect on the save button
                    If e.KeyCode = Windows.Forms.Keys.F12 Then
                        _cfg.Fields.MainSaveButton.Highlight()
                        Exit Sub
                    End If
                    'ALT+S will trigger the save button click event
                    If e.Alt And e.KeyCode = Windows.Forms.Keys.S Then
                        ' Acts only when the save button is currently writable, so the shortcut
                        ' cannot save while Save is suppressed or read-only; MainSaveButton_Click
                        ' checks the same permission again.
                        If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Write Then
                            _cfg.Fields.MainSaveButton.Select()
                            ' Passing Nothing for sender and e is harmless, because neither click
                            ' handler reads its arguments.
                            _cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If
                    'Cancel keys
                    'F11 will trigger the highlight effect on the cancel button
                    If e.KeyCode = Windows.Forms.Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()
                        Exit Sub
                    End If
                    'ALT+C will trigger the cancel button click event
                    If e.Alt And e.KeyCode = Windows.Forms.Keys.C Then
                        ' Main_RefreshControlPermissions always gives the cancel button Write as
                        ' its modal permission, so this check normally passes unless a state or
                        ' other permission overrides it.
                        If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Write Then
                            _cfg.Fields.MainCancelButton.Select()
                            _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Runs even when no exception occurred, so an abort flag that is already set also
                ' triggers the critical error report here.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub


#End Region

#Region " Field Event Handlers "

        ''' <summary>
        ''' When TaxReturnID is set, copies three flags of the tax return into the fields, calling
        ''' TaxReturn_Simple.Get once for each flag. When TaxReturnID is Nothing, it clears them to
        ''' False, False and Nothing. Unlike the other change handlers, it neither marks the binder
        ''' dirty nor refreshes permissions; GetState reads these fields the next time RefreshState
        ''' runs.
        ''' </summary>
        Public Sub TaxReturnID_TextChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields


                    'TaxReturnID
                    If Not .TaxReturnID Is Nothing Then
                        .InclSpouse_IsNo = _
                                Helpers.RENNONOR.DataLayer.TaxReturn_Simple.Get( _
                                        .TaxReturnID).GetSingleValue(Of Boolean)(TaxReturn_Simple.Fields.InclSpouse_IsNo, True)
                    Else
                        .InclSpouse_IsNo = False
                    End If


                    'TaxReturnID
                    If Not .TaxReturnID Is Nothing Then
                        .TaxReturnStatusID_IsFinal = _
                                Helpers.RENNONOR.DataLayer.TaxReturn_Simple.Get( _
                                        .TaxReturnID).GetSingleValue(Of Boolean)(TaxReturn_Simple.Fields.TaxReturnStatusID_IsFinal, True)
                    Else
                        .TaxReturnStatusID_IsFinal = False
                    End If


                    'TaxReturnID
                    If Not .TaxReturnID Is Nothing Then
                        ' VersionNo is a nullable Integer; GetState feeds it into the
                        ' VersionNoEquals1 flag, which makes TSJTypeIDComboBox read-only.
                        .VersionNo = Helpers.RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Integer?)(TaxReturn_Simple.Fields.VersionNo, True)
                    Else
                        .VersionNo = Nothing
                    End If

                End With
            Catch myEx As ScreenDataException
                _cfg.SetAbortAndClose(myEx, myEx.Message, myEx.ParameterText, myEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub


        ''' <summary>
        ''' Every edit marks the binder dirty before the refresh, because
        ''' Main_RefreshControlPermissions reads IsDirty to decide the Save permission and the
        ''' Cancel caption. The five handlers that follow use the same pattern.
        ''' </summary>
        Public Sub BankAccountNoTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                End With
                _cfg.DataBinder.IsDirty = True
                ' Runs without its own Try, so an exception raised while refreshing is caught by
                ' this handler's Catch blocks.
                Main_RefreshControlPermissions(Nothing)
            Catch myEx As ScreenDataException
                _cfg.SetAbortAndClose(myEx, myEx.Message, myEx.ParameterText, myEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        Public Sub BankNameTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                End With
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(Nothing)
            Catch myEx As ScreenDataException
                _cfg.SetAbortAndClose(myEx, myEx.Message, myEx.ParameterText, myEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' Combo boxes react to SelectedValueChanged instead of TextChanged, with the same
        ''' dirty-and-refresh effect, so picking a value can make Save writable.
        ''' </summary>
        Public Sub CountryIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                End With
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(Nothing)
            Catch myEx As ScreenDataException
                _cfg.SetAbortAndClose(myEx, myEx.Message, myEx.ParameterText, myEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        Public Sub CurrencyIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                End With
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(Nothing)
            Catch myEx As ScreenDataException
                _cfg.SetAbortAndClose(myEx, myEx.Message, myEx.ParameterText, myEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        Public Sub InterestAmtTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                End With
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(Nothing)
            Catch myEx As ScreenDataException
                _cfg.SetAbortAndClose(myEx, myEx.Message, myEx.ParameterText, myEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        Public Sub TaxAmtTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                End With
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(Nothing)
            Catch myEx As ScreenDataException
                _cfg.SetAbortAndClose(myEx, myEx.Message, myEx.ParameterText, myEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' A TSJType selection counts as an edit even when the state has made the combo read-only;
        ''' the dirty flag is set whenever the event fires.
        ''' </summary>
        Public Sub TSJTypeIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                End With
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(Nothing)
            Catch myEx As ScreenDataException
                _cfg.SetAbortAndClose(myEx, myEx.Message, myEx.ParameterText, myEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub


#End Region

#Region " Field Validation "

        ''' <summary>
        ''' Runs the custom validation only when the text differs from the previous text. After a
        ''' successful check, ResetPrevText makes a later Validated event with no new typing skip
        ''' the check.
        ''' </summary>
        Public Sub BankAccountNoTextBox_Validated(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    If .BankAccountNoTextBox.HasTextChanged Then
                        _cfg.CustomMethodResult = _cfg.CustomMethods.BankAccountNoTextBox_Validated(sender, e)
                        ' A result that signals a data exception is rethrown so that the Catch
                        ' below aborts and closes the screen; in that case ResetPrevText is not
                        ' reached.
                        If (_cfg.CustomMethodResult.IsScreenDataException) Then
                            Throw New ScreenDataException(_cfg.CustomMethodResult)
                        ElseIf _cfg.CustomMethodResult.HasMessage Then
                            ' A non-fatal message is only shown to the user; the value stays as
                            ' typed, and the screen carries on.
                            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                        End If
                        'Reset the PreviousText property (don't integrate with UC).
                        .BankAccountNoTextBox.ResetPrevText()
                    End If
                End With
            Catch myEx As ScreenDataException
                _cfg.SetAbortAndClose(myEx, myEx.Message, myEx.ParameterText, myEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

#Region " Methods that get called based on user interaction to set field IsEnabled, IsMandatory etc "

        ''' <summary>
        ''' Sets only modal permissions, and only for the three toolbar buttons. Save is writable
        ''' when the data is dirty and Main_IsValid holds. For example, if an amount has been typed
        ''' but BankNameTextBox is still empty, Save stays Suppressed. The method has no Try of its
        ''' own, so its exceptions go to the caller.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType,
                Optional gridName As String = Nothing)
            Static mIsDirtyOnLastDatabinderRefresh As Boolean
            With _cfg.Fields


                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
                Dim enableSaveButton As Boolean = True
                If Not Main_IsValid() Then enableSaveButton = False

                If isDirty <> mIsDirtyOnLastDatabinderRefresh Then mIsDirtyOnLastDatabinderRefresh = isDirty
                If isDirty = True Then
                    If enableSaveButton = True Then
                        .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Write
                    Else
                        .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Suppressed
                    End If
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Suppressed
                End If


                ' A dirty screen shows "&Cancel", where the ampersand makes C the mnemonic; a
                ' clean screen gets its default caption back through ResetCaption.
                If isDirty = False Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If
                .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Write

                ' Delete is offered only for a record that already has a TaxInterestID; a new,
                ' unsaved record cannot be deleted.
                If Not .TaxInterestID Is Nothing Then
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Write
                Else
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Suppressed

                End If
            End With
        End Sub
        ''' <summary>
        ''' Returns False at the first missing mandatory value. BankAccountNoTextBox and
        ''' TaxAmtTextBox are not checked here, so they may be left empty without blocking Save.
        ''' Only Nothing counts as missing.
        ''' </summary>
        Public Function Main_IsValid() As Boolean


            With _cfg.Fields


                If .TaxReturnID Is Nothing Then Return False
                If .BankNameTextBox.Value Is Nothing Then Return False
                If .CountryIDComboBox.SelectedValue Is Nothing Then Return False
                If .CurrencyIDComboBox.SelectedValue Is Nothing Then Return False
                If .InterestAmtTextBox.Value Is Nothing Then Return False
                If .TSJTypeIDComboBox.SelectedValue Is Nothing Then Return False
                Return True


            End With
        End Function

#End Region

#Region " State Management functions "

        ''' <summary>
        ''' The State constructor takes its arguments by position. The first two are complements of
        ''' each other, so exactly one of the new and edit flags holds. The other four are matched
        ''' against True, True, True and 1.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Return New State(.TaxInterestID Is Nothing, _
                               Not .TaxInterestID Is Nothing, _
                               GeneralHelpers.ExactMatch(.HasProformaData, True), _
                               GeneralHelpers.ExactMatch(.InclSpouse_IsNo, True), _
                               GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True), _
                               GeneralHelpers.ExactMatch(.VersionNo, 1))
            End With
        End Function
        ''' <summary>
        ''' The sequence is snapshot, reset, set and apply: every listed control's state permission
        ''' is reset first, then each true condition sets it to Read, and nothing is applied until
        ''' all conditions have run. Conditions therefore combine as OR. For example, an existing
        ''' record on a non-final return makes only CountryIDComboBox and TSJTypeIDComboBox
        ''' read-only, while a final return makes every listed control Read.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    _currentState = GetState()
                    .MainSaveButton.ControlPermissions.ResetState()
                    .MainDeleteButton.ControlPermissions.ResetState()
                    .BankAccountNoTextBox.ControlPermissions.ResetState()
                    .BankNameTextBox.ControlPermissions.ResetState()
                    .CountryIDComboBox.ControlPermissions.ResetState()
                    .CurrencyIDComboBox.ControlPermissions.ResetState()
                    .InterestAmtTextBox.ControlPermissions.ResetState()
                    .TaxAmtTextBox.ControlPermissions.ResetState()
                    .TSJTypeIDComboBox.ControlPermissions.ResetState()
                    ' A final tax return locks every edit control in this list, and the save and
                    ' delete buttons further below.
                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .BankAccountNoTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Read
                    End If
                    If _currentState.HasProformaData Then
                        .BankNameTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Read
                    End If
                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .BankNameTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Read
                    End If
                    ' Once a record exists, its country can no longer be changed.
                    If _currentState.Edit Then
                        .CountryIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Read
                    End If
                    If _currentState.HasProformaData Then
                        .CountryIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Read
                    End If
                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .CountryIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Read
                    End If
                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .CurrencyIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Read
                    End If
                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .InterestAmtTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Read
                    End If
                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .TaxAmtTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Read
                    End If
                    ' TSJTypeIDComboBox has the most locks: it becomes read-only for an existing
                    ' record, pro forma data, InclSpouse_IsNo, a final return or version 1.
                    If _currentState.Edit Then
                        .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Read
                    End If
                    If _currentState.HasProformaData Then
                        .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Read
                    End If
                    If _currentState.InclSpouse_IsNo Then
                        .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Read
                    End If
                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Read
                    End If
                    If _currentState.VersionNoEquals1 Then
                        .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Read
                    End If
                    ' How this Read state combines with the modal permission set in
                    ' Main_RefreshControlPermissions is decided inside ControlPermissions; the
                    ' result is what CurrentPermissionType returns.
                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .MainSaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.Read
                        .MainDeleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.Read
                    End If
                    ' MainCancelButton is neither reset nor applied here, so its permission comes
                    ' only from Main_RefreshControlPermissions.
                    .BankAccountNoTextBox.ControlPermissions.ApplyPermissionType()
                    .BankNameTextBox.ControlPermissions.ApplyPermissionType()
                    .CountryIDComboBox.ControlPermissions.ApplyPermissionType()
                    .CurrencyIDComboBox.ControlPermissions.ApplyPermissionType()
                    .InterestAmtTextBox.ControlPermissions.ApplyPermissionType()
                    .TaxAmtTextBox.ControlPermissions.ApplyPermissionType()
                    .TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                    .MainDeleteButton.ControlPermissions.ApplyPermissionType()
                End With
            Catch myEx As ScreenDataException
                _cfg.SetAbortAndClose(myEx, myEx.Message, myEx.ParameterText, myEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region


#Region " Toolbar Main Save/Cancel "

        ''' <summary>
        ''' Checks the Write permission again, so both the click and the Alt+S path stop when Save
        ''' is not writable. Main_PreSave must return True before Main_Save runs. parentRefresh is
        ''' always True here, so only the save result decides what follows.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As System.Object, e As System.EventArgs)
            Dim parentRefresh As Boolean = True
            With _cfg.Fields
                If .MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Write Then
                    If _cfg.DataBinder.Main_PreSave Then
                        Dim result As Boolean

                        result = _cfg.DataBinder.Main_Save()
                        If result And parentRefresh Then
                            ' On a form shown with ShowDialog, setting DialogResult closes the
                            ' form and returns OK to the caller.
                            If _cfg.IsCloseOnSave Then
                                _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK
                            ElseIf Not _cfg.IsResetOnSave Then
                                ' Clearing IsInitialised and copying the current TaxInterestID
                                ' into the spawn parameters makes Refresh reload the same record.
                                _cfg.IsInitialised = False
                                _cfg.SpawnParameters.TaxInterestID = .TaxInterestID
                                _cfg.Refresh()
                            End If
                        End If
                        ' In reset mode, Refresh runs without copying the ID, so the screen
                        ' reloads from whatever spawn parameters it already holds.
                        If result And parentRefresh And _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False
                            _cfg.Refresh()
                        End If
                    End If
                End If
            End With
        End Sub


        ''' <summary>
        ''' Closes at once with Cancel, without asking about unsaved changes and without checking
        ''' any permission.
        ''' </summary>
        Public Sub CancelButton_Click(sender As System.Object, e As System.EventArgs)
            With _cfg.Fields
                _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.Cancel
                _cfg.DialogForm.Close()
            End With
        End Sub

#End Region


#Region " Toolbar Delete Data "

        Public Sub DeleteButton_Click(sender As System.Object, e As System.EventArgs)
            With _cfg.Fields
                ' The data binder deletes only after the user answers Yes. A failed delete leaves
                ' the dialog open with no result set.
                If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?") = Windows.Forms.DialogResult.Yes Then
                    If _cfg.DataBinder.Delete() Then
                        _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK
                    End If
                End If
            End With
        End Sub

#End Region
    End Class
End Namespace
