' Drives a client extension-type editor dialog by reacting to field changes, keeping dependent
' lookups and captions in step, judging validity and applying control permissions. Handlers reach
' the screen only through the shared Configuration, reading values from its Fields and marking its
' DataBinder dirty. Changes cascade: a project-type filter resolves a tax authority, which reloads
' the extension-type list and authority name, and a status change sets IsFiled, which makes the
' extension date required. Editing handlers call Main_RefreshControlPermissions so Save is enabled
' only when the data is dirty and valid, while RefreshState applies state-based locks. Most event
' handlers route exceptions into SetAbortAndClose and report a critical screen error in Finally.
Imports RalnoRo
Imports TELRAREL.Common

Namespace ClientExtensionType.Editor

    Public Class BusinessLogic

        ''' <summary>
        ''' Shared screen configuration; every member reaches fields, the data binder, the dialog
        ''' form and the abort flags through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Filled only by RefreshState from GetState, so it stays Nothing until RefreshState first
        ''' runs.
        ''' </summary>
        Private _currentState As State
        ''' <summary>
        ''' Holds the dirty flag seen on the latest Main_RefreshControlPermissions call.
        ''' </summary>
        Private _lastDataBinderIsDirty As Boolean
        Friend ReadOnly Property CurrentState() As State
            Get
                Return _currentState
            End Get
        End Property

        ''' <summary>
        ''' Only stores the configuration; no field, lookup or permission is touched until a handler
        ''' or RefreshState runs.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Keyboard shortcuts: F7 moves focus backward and F8 forward from the active control, F12
        ''' and F11 highlight Save and Cancel, Alt+S and Alt+C run those buttons.
        ''' </summary>
        Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
            Try

                With _cfg
                    If e.KeyCode = Windows.Forms.Keys.F7 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = Windows.Forms.Keys.F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    ElseIf e.KeyCode = Windows.Forms.Keys.F12 Then
                        _cfg.Fields.MainSaveButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Windows.Forms.Keys.S Then
                        ' Alt+S obeys the same permission as a click, so a disabled Save button
                        ' (for example clean or invalid data) makes the shortcut do nothing.
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Enabled Then
                            .Fields.MainSaveButton.Select()
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.KeyCode = Windows.Forms.Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Windows.Forms.Keys.C Then
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Enabled Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With
            Catch ee As TELRAREL.Common.Structures.ScreenDataException
                ' A ScreenDataException carries its own parameter text and user message, which are
                ' passed on; any other exception is recorded as is.
                _cfg.SetAbortAndClose(ee, ee.Message, ee.ParameterText, ee.UserErrorMessage)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Finally also runs when nothing was thrown, so an abort flag already set on the
                ' configuration is reported here too.
                If _cfg.IsAbortAndClose Then Main.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Shows the selected client's name, looked up by ClientID, and clears the name box when no
        ''' client is set.
        ''' </summary>
        Public Sub ClientID_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try

                With _cfg.Fields
                    If .ClientID IsNot Nothing Then
                        .ClientNameTextBox.Value = _
                            TELRAREL.Common.Helpers.RENNONOR.DataLayer.[Client].Get(.ClientID).GetSingleValue(Of String)(DAL.Silos.Client.Fields.CLIENTNAME, True)
                    Else
                        .ClientNameTextBox.Value = Nothing
                    End If
                End With
            Catch ee As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ee, ee.Message, ee.ParameterText, ee.UserErrorMessage)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then Main.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Order matters: the extension-type list is emptied and rebuilt for the current tax
        ''' authority, then TaxAuthorityID is re-derived from the filter's project type, and
        ''' TaxAuthorityID_TextChanged rebuilds the list and authority name again for the new value.
        ''' </summary>
        Public Sub FilterProjectTypeID_TextChanged(sender As Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    .ExtensionTypeIDComboBox.SelectedValue = Nothing

                    If .TaxAuthorityID IsNot Nothing Then
                        .ExtensionTypeIDComboBox.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Enabled
                        ' The second argument is True only for a record with no
                        ' ClientExtensionTypeID yet; the result is kept in SCREENDATA so the
                        ' loaded rows outlive this call.
                        SCREENDATA.ExtensionTypeIDComboBox_CACHEITEM = _
                                            TELRAREL.Common.Helpers.RENNONOR.DataLayer.ExtensionType.Get(.TaxAuthorityID, .ClientExtensionTypeID Is Nothing, .FilterProjectTypeID)
                        If SCREENDATA.ExtensionTypeIDComboBox_CACHEITEM.Success = False Then
                            Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.ExtensionTypeIDComboBox_CACHEITEM)
                        End If
                        ' Events are suppressed while the combo is repopulated so loading rows
                        ' does not fire its selection-change handler, which would clear the date
                        ' and mark the record dirty.
                        WinForms.Settings.WFSV.IsSuppressEvents = True
                        .ExtensionTypeIDComboBox.Initialize(SCREENDATA.ExtensionTypeIDComboBox_CACHEITEM.Data, DAL.Silos.ExtensionType.Fields.EXTENSIONTYPEID, DAL.Silos.ExtensionType.Fields.EXTENSIONTYPENAME)
                        WinForms.Settings.WFSV.IsSuppressEvents = False
                    Else
                        ' Without a tax authority the combo is disabled through its dependency
                        ' permission and left empty from the earlier reset.
                        .ExtensionTypeIDComboBox.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Disabled
                    End If

                    If .FilterProjectTypeID IsNot Nothing Then
                        ' Takes TAXAUTHORITYID from the filter's project type; a project type with
                        ' no authority leaves TaxAuthorityID Nothing, disabling the extension-type
                        ' combo below.
                        .TaxAuthorityID = TELRAREL.Common.Helpers.RENNONOR.DataLayer.[ProjectType_SimpleList].Get(False, .FilterProjectTypeID, Nothing).GetSingleValue(Of System.Nullable(Of Integer))(DAL.Silos.ProjectType_SimpleList.Fields.TAXAUTHORITYID, True)
                    Else
                        .TaxAuthorityID = Nothing
                    End If

                    Call TaxAuthorityID_TextChanged(sender, e)
                End With
            Catch ee As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ee, ee.Message, ee.ParameterText, ee.UserErrorMessage)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then Main.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Any date edit marks the record dirty and re-evaluates Save, Cancel and Delete
        ''' permissions.
        ''' </summary>
        Public Sub ExtensionDateDatePicker_ValueChanged(sender As Object, e As System.EventArgs)
            Try

                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Call Main_RefreshControlPermissions(Nothing)
                End With
            Catch ee As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ee, ee.Message, ee.ParameterText, ee.UserErrorMessage)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then Main.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Derives IsFiled from the chosen status's ISFILED column; with no status selected IsFiled
        ''' is False, so the date becomes optional.
        ''' </summary>
        Public Sub ExtensionStatusIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try

                With _cfg.Fields
                    If .ExtensionStatusIDComboBox.SelectedValue IsNot Nothing Then
                        .IsFiled = TELRAREL.Common.Helpers.RENNONOR.DataLayer.ExtensionStatus.Get(.ExtensionStatusIDComboBox.SelectedValue).GetSingleValue(Of System.Boolean)(DAL.Silos.ExtensionStatus.Fields.ISFILED, True)
                    Else
                        .IsFiled = False
                    End If

                    ' Called directly so the date caption follows IsFiled at once, before validity
                    ' is rechecked below.
                    Call IsFiled_TextChanged(sender, e)
                    _cfg.DataBinder.IsDirty = True
                    Call Main_RefreshControlPermissions(Nothing)
                End With
            Catch ee As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ee, ee.Message, ee.ParameterText, ee.UserErrorMessage)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then Main.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' The asterisk marks the date as required; a missing IsFiled is treated like False, giving
        ''' the plain caption, which matches Main_IsValid requiring the date only when IsFiled is
        ''' True.
        ''' </summary>
        Public Sub IsFiled_TextChanged(sender As Object, e As EventArgs)
            Try

                With _cfg.Fields
                    If If(.IsFiled Is Nothing, Nothing, .IsFiled) Then
                        .ExtensionDateDatePicker_Label.Caption = "Extension Date: *"
                    Else
                        .ExtensionDateDatePicker_Label.Caption = "Extension Date: "
                    End If
                End With
            Catch ee As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ee, ee.Message, ee.ParameterText, ee.UserErrorMessage)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then Main.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Reductive dependency step: the extension-type list depends on the tax authority, so its
        ''' selection is cleared first and the list is reloaded or disabled to match the new
        ''' TaxAuthorityID.
        ''' </summary>
        Public Sub TaxAuthorityID_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try

                With _cfg.Fields
                    ' Reductive Dependency Processing \ Initialise
                    .ExtensionTypeIDComboBox.SelectedValue = Nothing

                    If .TaxAuthorityID IsNot Nothing Then
                        .ExtensionTypeIDComboBox.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Enabled
                        SCREENDATA.ExtensionTypeIDComboBox_CACHEITEM = _
                                            TELRAREL.Common.Helpers.RENNONOR.DataLayer.ExtensionType.Get(.TaxAuthorityID, .ClientExtensionTypeID Is Nothing, .FilterProjectTypeID)
                        ' A failed lookup is raised as a ScreenDataException, which the Catch
                        ' below turns into an abort and close.
                        If SCREENDATA.ExtensionTypeIDComboBox_CACHEITEM.Success = False Then
                            Throw New TELRAREL.Common.Structures.ScreenDataException(SCREENDATA.ExtensionTypeIDComboBox_CACHEITEM)
                        End If
                        WinForms.Settings.WFSV.IsSuppressEvents = True
                        .ExtensionTypeIDComboBox.Initialize(SCREENDATA.ExtensionTypeIDComboBox_CACHEITEM.Data, DAL.Silos.ExtensionType.Fields.EXTENSIONTYPEID, DAL.Silos.ExtensionType.Fields.EXTENSIONTYPENAME)
                        WinForms.Settings.WFSV.IsSuppressEvents = False
                    Else
                        .ExtensionTypeIDComboBox.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Disabled
                    End If
                    ' /Reductive Dependency Processing

                    If .TaxAuthorityID IsNot Nothing Then
                        ' Fills the read-only authority name from the TaxAuthority lookup, or
                        ' clears it when no authority is set.
                        .TaxAuthorityNameTextBox.Value = _
                            TELRAREL.Common.Helpers.RENNONOR.DataLayer.[TaxAuthority].Get(False, .TaxAuthorityID).GetSingleValue(Of String)(DAL.Silos.TaxAuthority.Fields.TAXAUTHORITYNAME, True)
                    Else
                        .TaxAuthorityNameTextBox.Value = Nothing
                    End If
                End With
            Catch ee As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ee, ee.Message, ee.ParameterText, ee.UserErrorMessage)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then Main.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' The extension date is cleared whichever way the selection goes, so every change of
        ''' extension type requires the date to be entered again.
        ''' </summary>
        Public Sub ExtensionTypeIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    ' Nullification Processing
                    If .ExtensionTypeIDComboBox.SelectedValue Is Nothing Then
                        .ExtensionDateDatePicker.Value = Nothing
                    End If
                    ' /Nullification Processing
                    If .ExtensionTypeIDComboBox.SelectedValue IsNot Nothing Then
                        .ExtensionDateDatePicker.Value = Nothing
                    End If
                    ' After the change the record is dirty, permissions and state are recomputed,
                    ' and RefreshState may lock the date picker for types with a due day.
                    _cfg.DataBinder.IsDirty = True
                    Call Main_RefreshControlPermissions(Nothing)
                    RefreshState()
                    ' Custom Logic Processing
                    _cfg.CustomMethodResult = _cfg.CustomMethods.ExtensionTypeIDComboBox_SelectedValueChanged(sender, e)
                    If _cfg.CustomMethodResult.IsScreenDataException Then
                        Throw New Common.Structures.ScreenDataException(_cfg.CustomMethodResult)
                    ElseIf _cfg.CustomMethodResult.HasMessage Then
                        WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                    End If
                    ' /Custom Logic Processing
                End With
            Catch ee As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ee, ee.Message, ee.ParameterText, ee.UserErrorMessage)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then Main.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Recalculates project totals for the current ClientID; on failure it logs non-validation
        ''' errors, always shows the user message and returns False, and it is called from the save
        ''' path after a successful save.
        ''' </summary>
        Friend Function Project_CalcTotal() As Boolean
            With _cfg.Fields
                Dim procResult As DAL.Framework.ProcResult
                Dim isSuccess As Boolean = True
                procResult = TELRAREL.Common.Helpers.RENNONOR.DataLayer.[Project_CalcTotals].Execute(Nothing, .ClientID, False, False, Nothing)
                If procResult.Success = False Then
                    isSuccess = False
                    If procResult.IsNotValidation Then Main.MainForm.LogScreenProcResultError(procResult)
                    WinForms.Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage())
                End If

                Return isSuccess
            End With

        End Function

        ''' <summary>
        ''' Save is enabled only when the binder is dirty and Main_IsValid passes; otherwise it is
        ''' marked Invalid. Cancel stays enabled, captioned "&amp;Cancel" while dirty, and Delete is
        ''' enabled only for a stored record that has a ClientExtensionTypeID.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
            With _cfg.Fields
                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
                Dim isValid As Boolean = True

                ' Default Validation Processing
                If Main_IsValid() = False Then
                    isValid = False
                End If
                ' /Default Validation Processing

                ' Dirty Tracking
                If isDirty <> _lastDataBinderIsDirty Then _lastDataBinderIsDirty = isDirty
                ' /Dirty Tracking

                ' Permission Setting
                If isDirty AndAlso isValid Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Invalid
                End If

                If Not isDirty Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If
                .MainCancelButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled

                If .ClientExtensionTypeID IsNot Nothing Then
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
                Else
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Invalid
                End If
                ' /Permission Setting

            End With

        End Sub

        ''' <summary>
        ''' Returns False at the first missing required value: client, a conditional extension date,
        ''' status, tax year and extension type, in that order.
        ''' </summary>
        Public Function Main_IsValid() As Boolean
            With _cfg.Fields
                ' Required Field Validation
                If .ClientID Is Nothing Then Return False
                ' IsFiled True makes the date required; IsFiled False skips the check; IsFiled
                ' Nothing enters the block but the second test fails, so the date is not required.
                ' Example: IsFiled = True with no date returns False.
                Dim requiredCondition As System.Nullable(Of Boolean) = If(.IsFiled Is Nothing, Nothing, .IsFiled)
                If requiredCondition Is Nothing OrElse requiredCondition = True Then
                    If .ExtensionDateDatePicker.Value Is Nothing AndAlso requiredCondition IsNot Nothing Then Return False
                End If

                If .ExtensionStatusIDComboBox.SelectedValue Is Nothing Then Return False
                If .TaxYearTextBox.Value Is Nothing Then Return False
                If .ExtensionTypeIDComboBox.SelectedValue Is Nothing Then Return False
                ' /Required Field Validation

                Return True
            End With
        End Function

        ''' <summary>
        ''' Builds the state from whether a ClientExtensionTypeID exists and from a due-day flag
        ''' that is True when no extension type is selected or the selected row's HASEXTENSIONDUEDAY
        ''' equals True.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Return New State(.ClientExtensionTypeID Is Nothing,
                                 .ClientExtensionTypeID IsNot Nothing,
                                 (.ExtensionTypeIDComboBox.SelectedValue Is Nothing) OrElse (TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(.ExtensionTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(DAL.Silos.ExtensionType.Fields.HASEXTENSIONDUEDAY), True)))
            End With

        End Function

        ''' <summary>
        ''' Recomputes the state, resets the four controls' permissions, applies the state rules and
        ''' then applies the result; resetting first lets a control unlock again once its condition
        ''' no longer holds.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    _currentState = GetState()

                    ' Reset Permissions
                    .MainSaveButton.ControlPermissions.ResetState()
                    .MainDeleteButton.ControlPermissions.ResetState()
                    .ExtensionDateDatePicker.ControlPermissions.ResetState()
                    .ExtensionTypeIDComboBox.ControlPermissions.ResetState()

                    ' State Based Permission Settings
                    If _currentState.ExtensionTypeID_HasExtensionDueDay Then .ExtensionDateDatePicker.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Disabled
                    ' Once a record is being edited its extension type can no longer be changed
                    ' here.
                    If _currentState.Edit Then .ExtensionTypeIDComboBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Disabled
                    ' /State Based Permission Settings

                    ' Apply Permissions
                    .ExtensionDateDatePicker.ControlPermissions.ApplyPermissionType()
                    .ExtensionTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                    ' Applies the permissions left on the Save and Delete buttons by the reset
                    ' above.
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                    .MainDeleteButton.ControlPermissions.ApplyPermissionType()
                    ' /Apply Permissions

                End With
            Catch ee As TELRAREL.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ee, ee.Message, ee.ParameterText, ee.UserErrorMessage)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then Main.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Runs only when Save is enabled, and saves only if Main_PreSave passes. After a
        ''' successful save the dialog closes with OK when IsCloseOnSave is set, or reloads the
        ''' saved record when reset-on-save is off, then totals are recalculated, and finally a
        ''' reset-on-save configuration reinitialises to a fresh screen.
        ''' </summary>
        Public Sub MainSaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            ' Stays True here, so a successful save always reaches the close, reload or reset
            ' steps below.
            Dim closeOnSave As Boolean = True
            Dim isRecalcTotalsOnSave As Boolean = False
            With _cfg.Fields
                If .MainSaveButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Enabled Then
                    If _cfg.DataBinder.Main_PreSave Then
                        Dim isSuccess As Boolean = _cfg.DataBinder.Main_Save
                        If isSuccess Then isRecalcTotalsOnSave = True
                        If isSuccess And closeOnSave Then
                            If _cfg.IsCloseOnSave Then
                                _cfg.DialogForm.DialogResult = Main.MainForm.DialogResult.OK
                            ElseIf _cfg.IsResetOnSave = False Then
                                _cfg.IsInitialised = False
                                ' Passes the saved record's ID to the spawn parameters so Refresh
                                ' reloads that same record rather than an empty screen.
                                _cfg.SpawnParameters.ClientExtensionTypeID = .ClientExtensionTypeID
                                _cfg.Refresh()
                            End If
                        End If
                        ' Totals are recalculated after the dialog result is set but before any
                        ' reset refresh, while ClientID still holds the saved value.
                        If isRecalcTotalsOnSave Then Call _cfg.BusinessLogic.Project_CalcTotal
                        If isSuccess And closeOnSave Then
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
        ''' Closes the dialog with Cancel without asking about unsaved changes; the Cancel caption
        ''' in Main_RefreshControlPermissions is the only dirty cue.
        ''' </summary>
        Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields

                _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
                _cfg.DialogForm.Close()
            End With

        End Sub

        ''' <summary>
        ''' Deletes only after the user confirms with Yes, and sets the dialog result to OK only
        ''' when DataBinder.Delete reports success; a No answer or failed delete leaves the dialog
        ''' open.
        ''' </summary>
        Public Sub DeleteButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                If WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?") = Main.MainForm.DialogResult.Yes Then
                    If _cfg.DataBinder.Delete Then _cfg.DialogForm.DialogResult = Main.MainForm.DialogResult.OK
                End If
            End With
        End Sub

    End Class

End Namespace
