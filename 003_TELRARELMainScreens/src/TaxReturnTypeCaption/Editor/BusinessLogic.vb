' Handles user actions on an editor screen for tax return type caption records: keyboard
' shortcuts, field edits, Save, Cancel and Delete, and the enabled state of those buttons.
' Everything goes through the Configuration given to the constructor, whose Fields, DataBinder and
' DialogForm carry the screen's data and dialog. Each edit handler sets DataBinder.IsDirty and
' then calls Main_RefreshControlPermissions, which enables Save only when the data is dirty and
' Main_IsValid passes. KeyDown, the edit handlers and RefreshState send exceptions to
' SetAbortAndClose, and their Finally blocks report a critical error to the main form whenever
' IsAbortAndClose is set.
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports Telerik.WinControls.UI

Namespace TaxReturnTypeCaption.Editor

Public Class BusinessLogic

    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Assigned only by RefreshState from GetState, so it stays Nothing until RefreshState has run
    ''' once.
    ''' </summary>
    Private _currentState As State

    Friend ReadOnly Property CurrentState() As State
        Get
            Return _currentState
        End Get
    End Property

    Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Opens the DBCaptionKeyword editor as a dialog. While this screen has unsaved edits, it is
    ''' never refreshed afterwards. Otherwise it refreshes unless the dialog came back Cancel with
    ''' HasRowVersionValidation False.
    ''' </summary>
    Public Sub MAIN_ADDDBCAPTIONKEYWORDBUTTON_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            Dim sr = RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(TELRAREL.Main.Screens.DBCaptionKeyword.Editor.Configuration), New TELRAREL.Main.Screens.DBCaptionKeyword.Editor.SpawnParameters)
            If _cfg.DataBinder.IsDirty Then
            Else
                If sr.Result = DialogResult.Cancel AndAlso sr.HasRowVersionValidation = False Then
                    'do nothing
                Else
                    _cfg.Refresh()
                End If
            End If
        End With
    End Sub
    ''' <summary>
    ''' F7 and F8 both move focus through SelectNextControl, with False and True respectively. F12
    ''' and F11 only highlight Save and Cancel. Alt+S and Alt+C run the matching click handler, but
    ''' only when that button's current permission is Enabled.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
        Try
            With _cfg
                If e.KeyCode = System.Windows.Forms.Keys.F7 Then
                    .SelectNextControl(CType(.Screen.ActiveControl, Control), False)
                ElseIf e.KeyCode = System.Windows.Forms.Keys.F8 Then
                    .SelectNextControl(CType(.Screen.ActiveControl, Control), True)
                ElseIf e.KeyCode = System.Windows.Forms.Keys.F12 Then
                    _cfg.Fields.MainSaveButton.Highlight()
                ElseIf e.Alt() And e.KeyCode = System.Windows.Forms.Keys.S Then
                    If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                        _cfg.Fields.MainSaveButton.Select()
                        ' Sender and event args are passed as Nothing because MainSaveButton_Click
                        ' reads neither.
                        _cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                ElseIf e.KeyCode = System.Windows.Forms.Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()
                ElseIf e.Alt() And e.KeyCode = System.Windows.Forms.Keys.C Then
                    If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                        _cfg.Fields.MainCancelButton.Select()
                        ' This closes the dialog at once with DialogResult.Cancel, whatever the
                        ' dirty state.
                        _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                End If
            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)

        Finally
            ' Finally runs on success too, so an abort flag set earlier by other code is also
            ' reported here.
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' IsDirty is set without comparing old and new text. Typing a character and deleting it still
    ''' leaves the screen dirty, and Save stays enabled as long as CaptionID and TaxReturnTypeID are
    ''' set.
    ''' </summary>
    Public Sub CaptionTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Unknown)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as CaptionTextBox_TextChanged. The selected value is not read here; the change
    ''' only marks the data dirty and recomputes permissions.
    ''' </summary>
    Public Sub CCHExportQuestionInfoStatusIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Unknown)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Same dirty-and-refresh pattern for the import status combo box.
    ''' </summary>
    Public Sub CCHImportQuestionInfoStatusIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Unknown)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Same dirty-and-refresh pattern for the copy status combo box.
    ''' </summary>
    Public Sub CopyQuestionInfoStatusIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Unknown)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Same dirty-and-refresh pattern for the notes text box.
    ''' </summary>
    Public Sub InternalNotesTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Unknown)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Sets only ModalPermissionType on the three buttons. For example, dirty with CaptionID
    ''' Nothing gives Save Disabled; dirty with both IDs set gives Save Enabled. Cancel is always
    ''' Enabled, and Delete is Enabled only while TaxReturnTypeCaptionID has a value.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
        ' A Static local in an instance method keeps one value per BusinessLogic instance across
        ' calls.
        Static s_IsDirty As Boolean
        Dim showDeleteButton As Boolean

        With _cfg.Fields
            Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
            Dim isValid As Boolean = True

            If Me.Main_IsValid = False Then isValid = False
            If isDirty <> s_IsDirty Then s_IsDirty = isDirty

            If isDirty AndAlso isValid Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
            End If

            If isDirty = False Then
                ' When clean, the caption goes back to the button's default. When dirty, it
                ' becomes "&Cancel", where the ampersand makes C the access key, matching Alt+C in
                ' KeyDown.
                .MainCancelButton.ResetCaption()
            Else
                .MainCancelButton.Caption = "&Cancel"
            End If
            .MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled


            ' This depends only on the record ID and not on dirty or valid state.
            showDeleteButton = ((.TaxReturnTypeCaptionID IsNot Nothing))

            If showDeleteButton Then
                .MainDeleteButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
            Else
                .MainDeleteButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
            End If

        End With

    End Sub
    ''' <summary>
    ''' Both IDs must be set. Returns on the first missing one, so a record with neither set fails
    ''' on CaptionID.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
        With _cfg.Fields
            If .CaptionID Is Nothing Then Return False
            If .TaxReturnTypeID Is Nothing Then Return False

            Return True
        End With
    End Function


    ''' <summary>
    ''' The two flags are always opposites: the first is True when TaxReturnTypeCaptionID is
    ''' Nothing, the second when it has a value.
    ''' </summary>
    Protected Function GetState() As State
        Return New State(_cfg.Fields.TaxReturnTypeCaptionID Is Nothing,
                         _cfg.Fields.TaxReturnTypeCaptionID IsNot Nothing)
    End Function

    ''' <summary>
    ''' Recomputes _currentState before resetting and reapplying permissions for Save and Delete.
    ''' Cancel's permission is left as it is.
    ''' </summary>
    Public Sub RefreshState()
        Try
            With _cfg.Fields
                _currentState = GetState()

                .MainSaveButton.ControlPermissions.ResetState()
                .MainDeleteButton.ControlPermissions.ResetState()

                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainDeleteButton.ControlPermissions.ApplyPermissionType()

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)

        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Runs only when Save is currently Enabled. Main_PreSave must return True before Main_Save is
    ''' tried, and nothing after it runs unless Main_Save returns True.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
        Dim success As Boolean = True

        With _cfg.Fields
            If .MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                If _cfg.DataBinder.Main_PreSave() Then
                    Dim isSaved As Boolean = _cfg.DataBinder.Main_Save()

                    If isSaved And success Then
                        ' With IsCloseOnSave, the dialog result becomes OK. If IsResetOnSave is
                        ' also True, the block below still refreshes afterwards.
                        If _cfg.IsCloseOnSave Then
                            _cfg.DialogForm.DialogResult = DialogResult.OK
                        Else
                            If _cfg.IsResetOnSave = False Then
                                _cfg.IsInitialised = False
                                ' Copying the ID into SpawnParameters before Refresh points the
                                ' reload at the record held in Fields when the save finished.
                                _cfg.SpawnParameters.TaxReturnTypeCaptionID = .TaxReturnTypeCaptionID
                                _cfg.Refresh()
                            End If
                        End If
                    End If

                    If isSaved And success = True Then
                        ' A reset refresh clears IsInitialised but leaves SpawnParameters as they
                        ' were.
                        If _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False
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
    ''' Asks a Yes/No question first. DialogResult becomes OK only when the answer is Yes and
    ''' DataBinder.Delete returns True; otherwise the dialog stays open.
    ''' </summary>
    Public Sub DeleteButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            Dim result = RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False)

            If result = DialogResult.Yes Then
                If _cfg.DataBinder.Delete Then
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                End If
            End If
        End With

    End Sub

    ''' <summary>
    ''' Both text boxes start from ForeColor Nothing and the background from
    ''' TrafficLightBGColour(12). When TrafficLightID has a value, its value replaces both colours.
    ''' </summary>
    Friend Sub ApplyTrafficLight()
        With _cfg.Fields
            .ScreenFullCaptionTextBox.ForeColor = Nothing
            .ScreenFullCaptionTextBox.ReadOnlyBackColor = TELRAREL.Common.Helpers.TrafficLightHelper.TrafficLightBGColour(12)
            If .TrafficLightID IsNot Nothing Then
                .ScreenFullCaptionTextBox.ForeColor = TELRAREL.Common.Helpers.TrafficLightHelper.TrafficLightFGColour(.TrafficLightID.Value)
                .ScreenFullCaptionTextBox.ReadOnlyBackColor = TELRAREL.Common.Helpers.TrafficLightHelper.TrafficLightBGColour(.TrafficLightID.Value)
            End If
            ' Permissions are applied again after the colour changes, once for each text box.
            .ScreenFullCaptionTextBox.ControlPermissions.ApplyPermissionType()

            .TaxReturnTypeFullNameTextBox.ForeColor = Nothing
            .TaxReturnTypeFullNameTextBox.ReadOnlyBackColor = TELRAREL.Common.Helpers.TrafficLightHelper.TrafficLightBGColour(12)
            If .TrafficLightID IsNot Nothing Then
                .TaxReturnTypeFullNameTextBox.ForeColor = TELRAREL.Common.Helpers.TrafficLightHelper.TrafficLightFGColour(.TrafficLightID.Value)
                .TaxReturnTypeFullNameTextBox.ReadOnlyBackColor = TELRAREL.Common.Helpers.TrafficLightHelper.TrafficLightBGColour(.TrafficLightID.Value)
            End If
            .TaxReturnTypeFullNameTextBox.ControlPermissions.ApplyPermissionType()

        End With
    End Sub
End Class

End Namespace
