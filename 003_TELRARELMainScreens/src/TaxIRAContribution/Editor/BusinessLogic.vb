' Runs the editor dialog for an IRA contribution record. It covers keyboard shortcuts,
' field-change handlers, the save, cancel and delete buttons, and the enabling of controls. Every
' method reaches the screen through the shared configuration in _cfg, using its Fields, DataBinder
' and DialogForm. Edits set DataBinder.IsDirty and then call Main_RefreshControlPermissions, which
' combines dirtiness with Main_IsValid to set the modal permission of the three buttons.
' RefreshState builds a State from the record ID, the proforma flag and the spouse flag, and uses
' it to lock the combo boxes. The handlers that catch exceptions record them with SetAbortAndClose
' and report them through MainForm.ScreenCriticalError in their Finally block.
Namespace TaxIRAContribution.Editor
    Public Class BusinessLogic
        ''' <summary>
        ''' Set once in the constructor and used by every member to reach fields, data binding, the
        ''' dialog form and the abort flags.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Holds the State built by the last call to RefreshState, and stays Nothing until
        ''' RefreshState first runs.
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

#Region "Editor-Specific Members"

        Public Sub KeyDown(e As KeyEventArgs) 
           Try
                With _cfg
                    If e.KeyCode = Keys.F7 Then _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    If e.KeyCode = Keys.F8 Then _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    ' F12 and F11 only highlight the save and cancel buttons, while Alt+S and
                    ' Alt+C actually run their click handlers.
                    If e.KeyCode = Keys.F12 Then _cfg.Fields.MainSaveButton.Highlight()
                    If (e.Alt = True And e.KeyCode = Keys.S) Then
                        ' The permission check stops the shortcut from saving while the save
                        ' button is not Enabled, so keyboard and mouse follow the same rule.
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                            .Fields.MainSaveButton.Select()
                            ' Passing Nothing is fine because MainSaveButton_Click does not read
                            ' its sender or event arguments.
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    End If
                    If e.KeyCode = Keys.F11 Then _cfg.Fields.MainCancelButton.Highlight()
                    If (e.Alt = True And e.KeyCode = Keys.C) Then
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                            .Fields.MainCancelButton.Select()
                            ' Closes the dialog with a Cancel result straight away, even when
                            ' there are unsaved edits.
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With
            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' This runs after either catch and also when the abort flag was already set before
                ' this handler ran.
                If _cfg.IsAbortAndClose = True Then TELRAREL.Main.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' When a tax return is chosen, the spouse flag is read from that return's data, so
        ''' RefreshState can later lock the TSJ combo.
        ''' </summary>
        Public Sub TaxReturnID_TextChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    If .TaxReturnID.HasValue = True Then
                        .InclSpouse_IsNo = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of System.Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_Simple.Fields.INCLSPOUSE_ISNO, True)
                    Else
                        ' With no tax return the flag is False, so that return gives no reason to
                        ' lock the TSJ combo.
                        .InclSpouse_IsNo = False
                    End If
                End With
            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose = True Then TELRAREL.Main.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Any change to the amount marks the screen dirty and recomputes the buttons, so Save
        ''' becomes Enabled once the other required fields are also filled.
        ''' </summary>
        Public Sub ContributionAmtTextBox_TextChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions()
                End With
            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose = True Then TELRAREL.Main.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Works the same way as the amount handler: it marks the screen dirty and recomputes the
        ''' button permissions.
        ''' </summary>
        Public Sub IRATypeIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions()
                End With
            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose = True Then TELRAREL.Main.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Works the same way as the amount handler: it marks the screen dirty and recomputes the
        ''' button permissions.
        ''' </summary>
        Public Sub TSJTypeIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions()
                End With
            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose = True Then TELRAREL.Main.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region


#Region "Main Control Validation, State and Permissions Logic"

        Private _doMain_RefreshControlPermissions As Boolean

        ''' <summary>
        ''' Save is Enabled only when the screen is both dirty and valid; otherwise it falls back to
        ''' Inherit, leaving the decision to the other permission layers. For example, an amount
        ''' typed with no IRA type chosen gives isDirty True and isValid False, so the result is
        ''' Inherit.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(Optional userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType = 0, Optional gridName As String = Nothing)
            With _cfg.Fields
                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
                Dim isValid As Boolean = True
                If Main_IsValid() = False Then isValid = False
                If isDirty <> _doMain_RefreshControlPermissions Then _doMain_RefreshControlPermissions = isDirty
                If isDirty = True AndAlso isValid <> False Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Inherit
                End If
                ' A clean screen restores the default cancel caption. A dirty one shows "&Cancel",
                ' whose ampersand marks C, the same key that KeyDown handles with Alt+C.
                If isDirty = False Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If
                ' Cancel stays enabled at the modal level in every case, so the user can always
                ' leave the dialog.
                .MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                ' Delete is offered only for a record that already has an ID, because a new,
                ' unsaved record has nothing to delete.
                If .TaxIRAContributionID.HasValue = True Then
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Inherit
                End If
            End With
        End Sub

        ''' <summary>
        ''' A tax return, an amount, an IRA type and a TSJ type are all required. The first one
        ''' found missing returns False, and Main_RefreshControlPermissions then keeps Save at
        ''' Inherit.
        ''' </summary>
        Public Function Main_IsValid() As Boolean
            With _cfg.Fields
                If .TaxReturnID Is Nothing Then
                    Return False
                End If
                If .ContributionAmtTextBox.Value Is Nothing Then
                    Return False
                End If
                If .IRATypeIDComboBox.SelectedValue Is Nothing Then
                    Return False
                End If
                If .TSJTypeIDComboBox.SelectedValue Is Nothing Then
                    Return False
                End If
            End With
            Return True
        End Function

#Region "State"

        Protected Function GetState() As State
            With _cfg.Fields
                ' The first two arguments are opposites drawn from whether the record ID has a
                ' value. The last two compare the proforma and spouse flags with True through
                ' ExactMatch.
                Return New State(Not .TaxIRAContributionID.HasValue, .TaxIRAContributionID.HasValue, TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(.HasProformaData, True), TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(.InclSpouse_IsNo, True))
            End With
        End Function

        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    _currentState = GetState()
                    ' Resetting first clears any Disabled left over from an earlier state. Without
                    ' it, a TSJ combo locked while the spouse flag was True would stay locked
                    ' after the flag turned False.
                    .MainSaveButton.ControlPermissions.ResetState()
                    .MainDeleteButton.ControlPermissions.ResetState()
                    .IRATypeIDComboBox.ControlPermissions.ResetState()
                    .TSJTypeIDComboBox.ControlPermissions.ResetState()
                    ' Proforma data locks both combos, while the spouse flag locks only the TSJ
                    ' combo; either condition alone is enough to disable it.
                    If (_currentState.HasProformaData = True) Then
                        .IRATypeIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    End If
                    If (_currentState.HasProformaData = True) Then
                        .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    End If
                    If (_currentState.InclSpouse_IsNo = True) Then
                        .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    End If
                    ' The permissions are applied only after every state rule has been set. Save
                    ' and Delete are reset and reapplied but get no state rule here, so only their
                    ' other layers decide.
                    .IRATypeIDComboBox.ControlPermissions.ApplyPermissionType()
                    .TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                    .MainDeleteButton.ControlPermissions.ApplyPermissionType()
                End With
            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose = True Then TELRAREL.Main.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
#End Region


#End Region

#Region "Button Events"

        ''' <summary>
        ''' Nothing happens unless Save is currently Enabled and Main_PreSave returns True. After a
        ''' successful Main_Save, close-on-save sets DialogResult to OK. If neither close-on-save
        ''' nor reset-on-save is set, the saved record is reloaded instead.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
            Dim doRefresh As Boolean = True
            With _cfg.Fields
                If .MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                    If _cfg.DataBinder.Main_PreSave = True Then
                        Dim done As Boolean
                        done = _cfg.DataBinder.Main_Save()
                        If done = True And doRefresh = True Then
                            If _cfg.IsCloseOnSave = True Then
                                _cfg.DialogForm.DialogResult = DialogResult.OK
                            ElseIf _cfg.IsResetOnSave = False Then
                                _cfg.IsInitialised = False ' We're going to refresh on a successful save so reinit.
                                ' Copying the ID into the spawn parameters makes the refresh
                                ' reload the record that was just saved, including one that was
                                ' new before the save.
                                _cfg.SpawnParameters.TaxIRAContributionID = .TaxIRAContributionID
                                _cfg.Refresh()
                            End If
                        End If
                        ' Reset-on-save reinitialises the screen without setting an ID. If
                        ' close-on-save is also set, both the OK result and this refresh take
                        ' place.
                        If done = True And doRefresh = True Then
                            If _cfg.IsResetOnSave = True Then
                                _cfg.IsInitialised = False ' We're going to refresh on a successful save so reinit.
                                _cfg.Refresh()
                            End If
                        End If
                    End If
                End If
            End With
        End Sub

        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
                _cfg.DialogForm.Close()
            End With
        End Sub

        ''' <summary>
        ''' The dialog result is set to OK only when the user confirms and DataBinder.Delete returns
        ''' True. A declined or failed delete leaves the dialog open.
        ''' </summary>
        Public Sub DeleteButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                If RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = DialogResult.Yes Then
                    If _cfg.DataBinder.Delete() = True Then
                        _cfg.DialogForm.DialogResult = DialogResult.OK
                    End If
                End If
            End With
        End Sub
#End Region

    End Class
End Namespace
