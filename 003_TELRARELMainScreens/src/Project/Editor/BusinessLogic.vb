' Runs the project editor screen: field change handlers, validation, state-based enabling of
' controls, and save and cancel. Most handlers mark the data binder dirty and call
' Main_RefreshControlPermissions, which asks Main_IsValid and sets the save and cancel buttons.
' Handlers that change which fields apply, such as project type and the parent-project flag, also
' call RefreshState, which builds a State through GetState and disables controls from it. All
' shared data lives in the Configuration given to the constructor. Errors in handlers become
' SetAbortAndClose, and a Finally block then shows MainForm.ScreenCriticalError.
Imports RalnoRo
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.GeneralHelpers

Namespace Project.Editor

    ''' <summary>
    ''' Holds nothing of its own except the configuration and the last computed State; every read
    ''' and write goes through _cfg.Fields, _cfg.DataBinder and the dialog form reached from _cfg.
    ''' </summary>
    Public Class BusinessLogic

#Region "  Class Level Declarations  "

        ''' <summary>
        ''' Supplied once by the constructor and never replaced, so every handler works on the same
        ''' fields, data binder, custom methods and abort flags.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Written only inside RefreshState, so it describes the fields as they were at the last
        ''' RefreshState call, not necessarily as they are now.
        ''' </summary>
        Private _currentState As State
        Friend ReadOnly Property CurrentState() As State
            Get
                Return _currentState
            End Get
        End Property

#End Region

#Region "  Constructors  "

        Sub New(ByVal config As Configuration)

            _cfg = config

        End Sub

#End Region

#Region "  Control Event Methods (Main)  "

        ''' <summary>
        ''' Each handled key returns at once, so one key press runs at most one action, and other
        ''' keys do nothing. F12 and F11 only highlight the save or cancel button; Alt+S and Alt+C
        ''' run the click handlers, and only while that button's current permission is Enabled.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)

            Try

                With _cfg

                    ' F7 and F8 both move focus from the active control through
                    ' _cfg.SelectNextControl and differ only in the Boolean flag passed.
                    If e.KeyCode = Keys.F7 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                        Return
                    End If

                    If e.KeyCode = Keys.F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                        Return
                    End If

                    If e.KeyCode = Keys.F12 Then
                        _cfg.Fields.MainSaveButton.Highlight()
                        Return
                    End If

                    If (e.Alt) And (e.KeyCode = Keys.S) Then
                        ' The button is selected before MainSaveButton_Click runs; the handler
                        ' gets Nothing for sender and e, never reads them, and checks the same
                        ' permission again itself.
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
                            .Fields.MainSaveButton.Select()
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                        Return
                    End If

                    If e.KeyCode = Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()
                        Return
                    End If

                    If (e.Alt) And (e.KeyCode = Keys.C) Then
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                        Return
                    End If


                End With

            Catch ex As Structures.ScreenDataException
                ' A ScreenDataException passes its parameter text and user message into the abort;
                ' any other exception aborts with the exception alone.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Runs after either catch and on success too, so the critical-error screen appears
                ' whenever an abort was flagged, including one flagged by code this handler
                ' called.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Opens the client selector as a dialog with no preselected client; Main_IsActive is True
        ''' only while the project has no ProjectID. A cancelled dialog changes nothing. This
        ''' handler has no Try block; the ClientIDSelector_TextChanged call it makes handles its own
        ''' errors.
        ''' </summary>
        Public Sub ClientIDSelectorButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields

                ' Show Screen Dialog
                Dim SR As WinForms.Layout.Screens.ScreenResult = MainForm.OpenDialog(GetType(Client.Selector.Configuration), New Client.Selector.SpawnParameters() With {.Main_IsActive = Not (_cfg.Fields.ProjectID.HasValue), .ClientID = Nothing})

                ' Process Dialog Result
                If SR.Result <> DialogResult.Cancel Then

                    ' Kept so the check below can tell whether the dialog picked a different
                    ' client.
                    Dim OldClientID As Integer? = .ClientID

                    ' ID and display name are written with WFSV.IsSuppressEvents on, and the
                    ' dependent change logic is then run once, explicitly, below.
                    WFSV.IsSuppressEvents = True
                    .ClientID = DirectCast(SR.Fields, Client.Selector.Fields).ClientID
                    .ClientIDSelector.Value = DirectCast(SR.Fields, Client.Selector.Fields).ClientName
                    WFSV.IsSuppressEvents = False

                    ' With nullable Integers, <> gives Nothing when either side is Nothing, and If
                    ' treats that as False, so the two extra clauses catch a change to or from no
                    ' client. Example: old Nothing and new 42 gives Nothing OrElse True, so the
                    ' refresh runs; 42 and 42 is False in all three clauses; both Nothing also
                    ' skips.
                    If (OldClientID <> .ClientID) OrElse (OldClientID Is Nothing AndAlso .ClientID IsNot Nothing) OrElse (OldClientID IsNot Nothing AndAlso .ClientID Is Nothing) Then
                        _cfg.BusinessLogic.ClientIDSelector_TextChanged(sender, e)
                    End If

                End If

            End With

        End Sub

        ''' <summary>
        ''' Pattern shared by most change handlers here: mark the data binder dirty, then set the
        ''' save and cancel buttons again from Main_IsValid, with errors sent through the same
        ''' abort-and-close route as KeyDown.
        ''' </summary>
        Public Sub CCHFormIDTextBox_TextChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(Nothing, Nothing)

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Rebuilds everything that depends on the client. With a client, the parent project list
        ''' is reloaded from that client's project simple list; without one, the combo is disabled
        ''' through its dependency permission. The office name is then read from the client record,
        ''' or cleared.
        ''' </summary>
        Public Sub ClientIDSelector_TextChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    ' Cleared first so that a parent project of the previous client cannot stay
                    ' selected after the client changes.
                    .ParentProjectIDComboBox.SelectedValue = Nothing
                    If .ClientID IsNot Nothing Then
                        .ParentProjectIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
                        ' The result is kept in SCREENDATA's cache item before it is checked; the
                        ' last argument is True only for a project that has no ProjectID yet.
                        SCREENDATA.ParentProjectIDComboBox_CACHEITEM = RENNONOR.DataLayer.Project_SimpleList.Get(Nothing, .ClientID, True, .ProjectID Is Nothing)
                        ' A failed load becomes a ScreenDataException, caught below, which aborts
                        ' and closes the screen instead of showing an empty list.
                        If Not SCREENDATA.ParentProjectIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.ParentProjectIDComboBox_CACHEITEM, False, False)
                        WFSV.IsSuppressEvents = True
                        ' PROJECTID becomes each item's value and PROJECTFULLNAME its display
                        ' text; suppression is switched off only after the list is filled.
                        .ParentProjectIDComboBox.Initialize(SCREENDATA.ParentProjectIDComboBox_CACHEITEM.Data, DAL.Silos.Project_SimpleList.Fields.PROJECTID, DAL.Silos.Project_SimpleList.Fields.PROJECTFULLNAME)
                        WFSV.IsSuppressEvents = False
                    Else
                        .ParentProjectIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Disabled
                    End If

                    If .ClientID IsNot Nothing Then
                        ' Takes the single OFFICENAME string from the client record fetched by
                        ' ClientID.
                        .OfficeNameTextBox.Value = RENNONOR.DataLayer.Client.Get(.ClientID, Nothing).GetSingleValue(Of String)(DAL.Silos.Client.Fields.OFFICENAME, True)
                    Else
                        .OfficeNameTextBox.Value = Nothing
                    End If

                    ' Revalidation matters here because ClientID is the first value Main_IsValid
                    ' requires.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(Nothing, Nothing)

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Form quantity is required by Main_IsValid, so this revalidation can turn the save button
        ''' on or off.
        ''' </summary>
        Public Sub FormQtyTextBox_TextChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(Nothing, Nothing)

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' The urgent flag is not part of Main_IsValid, so validity cannot change here; the call
        ''' still keeps both buttons in step.
        ''' </summary>
        Public Sub IsUrgentCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(Nothing, Nothing)

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        Public Sub NotesTextBox_TextChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(Nothing, Nothing)

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Complexity is required by Main_IsValid; RefreshState disables this combo when the State
        ''' says the project has a parent.
        ''' </summary>
        Public Sub ProjectComplexityIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(Nothing, Nothing)

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        Public Sub ProjectComplexityNotesTextBox_TextChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(Nothing, Nothing)

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Project name is not checked by Main_IsValid, so clearing it does not disable saving.
        ''' </summary>
        Public Sub ProjectNameTextBox_TextChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(Nothing, Nothing)

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Does more than the plain pattern: it clears the To tax year, reloads the parent-project
        ''' flag and the default filing method from the type's simple-list row, and ends with
        ''' RefreshState so the multi-year and parent rules follow the new type.
        ''' </summary>
        Public Sub ProjectTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    ' Together these two checks clear the To tax year whether or not a type is now
                    ' selected.
                    If .ProjectTypeIDComboBox.SelectedValue Is Nothing Then
                        .TaxYearToComboBox.SelectedValue = Nothing
                    End If

                    If .ProjectTypeIDComboBox.SelectedValue IsNot Nothing Then
                        .TaxYearToComboBox.SelectedValue = Nothing
                    End If

                    If .ProjectTypeIDComboBox.SelectedValue IsNot Nothing Then
                        ' HASPARENTPROJECT is read from the selected type's row; with no type, the
                        ' flag falls back to False.
                        .HasParentProject = RENNONOR.DataLayer.ProjectType_SimpleList.Get(False, .ProjectTypeIDComboBox.SelectedValue, Nothing, False).GetSingleValue(Of Boolean)(DAL.Silos.ProjectType_SimpleList.Fields.HASPARENTPROJECT, True)
                    Else
                        .HasParentProject = False
                    End If
                    ' Called directly so the label, parent selection and State update at once;
                    ' that handler runs RefreshState itself, before the filing method below is
                    ' set.
                    HasParentProject_TextChanged(sender, e)

                    If .ProjectTypeIDComboBox.SelectedValue IsNot Nothing Then
                        ' The type's DEFAULTFILINGMETHODID, read as a nullable Integer, replaces
                        ' any filing method already chosen; if it comes back Nothing the combo is
                        ' left empty, which Main_IsValid rejects.
                        .FilingMethodIDComboBox.SelectedValue = RENNONOR.DataLayer.ProjectType_SimpleList.Get(False, .ProjectTypeIDComboBox.SelectedValue, Nothing, False).GetSingleValue(Of Integer?)(DAL.Silos.ProjectType_SimpleList.Fields.DEFAULTFILINGMETHODID, True)
                    Else
                        .FilingMethodIDComboBox.SelectedValue = Nothing
                    End If

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(Nothing, Nothing)

                    ' Runs last, after the permission refresh, so the state rules are applied on
                    ' top of the button permissions just set.
                    RefreshState()

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        Public Sub TaxYearFromComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(Nothing, Nothing)

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        Public Sub TaxYearToComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(Nothing, Nothing)

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' An asterisk on the label marks the parent project as required, matching the parent check
        ''' in Main_IsValid; a False flag drops any parent selection. This handler does not mark the
        ''' binder dirty; callers that change data do that themselves.
        ''' </summary>
        Public Sub HasParentProject_TextChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    If .HasParentProject Then
                        .ParentProjectIDComboBox_Label.Caption = "Parent Project: *"
                    Else
                        .ParentProjectIDComboBox_Label.Caption = "Parent Project: "
                    End If
                    If Not .HasParentProject Then .ParentProjectIDComboBox.SelectedValue = Nothing

                    ' Rerun so that the parent flags in the State match the new value.
                    RefreshState()

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        Public Sub FilingMethodIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(Nothing, Nothing)

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Picking a parent clears the complexity notes. After the usual dirty-and-revalidate step,
        ''' the screen's custom method hook runs.
        ''' </summary>
        Public Sub ParentProjectIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    If .ParentProjectIDComboBox.SelectedValue IsNot Nothing Then
                        .ProjectComplexityNotesTextBox.Value = Nothing
                    End If

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(Nothing, Nothing)

                    ' The hook's result is stored on _cfg. A ScreenDataException result aborts
                    ' through the catch below; otherwise any message is shown in an OK box and the
                    ' handler carries on.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.ParentProjectIDComboBox_SelectedValueChanged(sender, e)

                    If _cfg.CustomMethodResult.IsScreenDataException Then Throw New Structures.ScreenDataException(_cfg.CustomMethodResult)
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

#End Region

#Region "  Public Methods  "

        ''' <summary>
        ''' Neither parameter is read, and every caller here passes Nothing. BufferIsValid stays
        ''' True, so the save button's modal permission is Enabled exactly when Main_IsValid is
        ''' True, and DependencyOrSecurity otherwise.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType,
                                                  Optional ByVal gridName As String = Nothing)

            With _cfg.Fields


                ' Is Valid
                Dim IsValid As Boolean = True                                   ' Master record-buffer validation, use in conjunction with individual control permission resets
                Dim BufferIsValid As Boolean = True                                   ' Grid record-buffer validation, use in conjunction with individual control permission resets
                If Not Main_IsValid() Then IsValid = False
                Static lastIsValid As Boolean
                If IsValid <> lastIsValid Then
                    lastIsValid = IsValid
                End If

                ' Save Button - Permission State
                If (IsValid) AndAlso (BufferIsValid) Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled ' control's final save state; do not reset to disabled
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.DependencyOrSecurity
                End If

                ' Cancel Button - Permission State
                If Not (IsValid) Then
                    ' An invalid record leaves the cancel button on its reset caption. A valid one
                    ' gets "&Cancel", where the ampersand makes C the mnemonic, matching the Alt+C
                    ' shortcut in KeyDown.
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If
                ' Enabled whatever the validity, so the user can always leave the screen.
                .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled ' control's final save state; do not reset to disabled

            End With

        End Sub

        ''' <summary>
        ''' Checks the required values in order and returns False at the first one missing: client,
        ''' form quantity, complexity, project type, From tax year, filing method, then parent
        ''' project. The To tax year, name, notes and urgent flag are not checked.
        ''' </summary>
        Public Function Main_IsValid() As Boolean

            With _cfg.Fields

                ' Return Value
                If (.ClientID Is Nothing) Then
                    Return False        ' Not a valid record-buffer if we don't have a Client ID
                End If

                ' Return Value
                If (.FormQtyTextBox.Value Is Nothing) Then
                    Return False
                End If

                ' Return Value
                If (.ProjectComplexityIDComboBox.SelectedValue Is Nothing) Then
                    Return False
                End If

                ' Return Value
                If (.ProjectTypeIDComboBox.SelectedValue Is Nothing) Then
                    Return False
                End If

                ' Return Value
                If (.TaxYearFromComboBox.SelectedValue Is Nothing) Then
                    Return False
                End If

                ' Return Value
                If (.FilingMethodIDComboBox.SelectedValue Is Nothing) Then
                    Return False
                End If

                ' Return Value
                Dim HPP As Boolean? = .HasParentProject
                ' Reduces to: flag True and no parent selected. Trace: a flag of Nothing makes the
                ' last clause False, so the record passes; False fails the first part; True with
                ' an empty parent combo returns False.
                If (((HPP Is Nothing) OrElse (HPP = True)) AndAlso (.ParentProjectIDComboBox.SelectedValue Is Nothing)) AndAlso (HPP IsNot Nothing) Then
                    Return False
                End If

            End With

            Return True

        End Function

        ' Get State (object)
        Protected Function GetState() As State

            ' Passes five flags: no ProjectID, a ProjectID present, HasParentProject checked by
            ' ExactMatch against False and against True, and whether the type is not multi-year.
            ' With no type selected, OrElse stops before SelectedDataRow is read, and the last
            ' flag is True.
            With _cfg.Fields

                Return New State((.ProjectID Is Nothing),
                                 (.ProjectID IsNot Nothing),
                                 ExactMatch(.HasParentProject, False),
                                 ExactMatch(.HasParentProject, True),
                                 ((.ProjectTypeIDComboBox.SelectedValue Is Nothing) OrElse (ExactMatch(.ProjectTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(DAL.Silos.ProjectType_SimpleList.Fields.ISMULTIYEAR), False))))

            End With

        End Function

        ' Refresh State
        Public Sub RefreshState()

            ' Each listed control's state permission is reset before the rules run, so a Disabled
            ' left by an earlier State does not stay. The rules only ever set Disabled. Example:
            ' an existing project whose type has a parent disables the client selector, its
            ' button, the parent combo, and both complexity controls.
            Try

                With _cfg.Fields

                    ' Setup/Instantiate
                    _currentState = GetState()

                    ' Reset All
                    .MainSaveButton.ControlPermissions.ResetState()
                    .ClientIDSelector.ControlPermissions.ResetState()                                                   ' Permission State to be determined; Originally set to Disabled by RefreshControlPermissions()
                    .ClientIDSelector_Button.ControlPermissions.ResetState()                                            ' Permission State to be determined; Originally set to Disabled by RefreshControlPermissions()
                    .ProjectComplexityIDComboBox.ControlPermissions.ResetState()                                        ' Permission State to be determined; Originally set to Disabled by RefreshControlPermissions()
                    .ProjectComplexityNotesTextBox.ControlPermissions.ResetState()                                      ' Permission State to be determined; Originally set to Disabled by RefreshControlPermissions()
                    .TaxYearToComboBox.ControlPermissions.ResetState()                                                  ' Permission State to be determined; Originally set to Disabled by RefreshControlPermissions()
                    .ParentProjectIDComboBox.ControlPermissions.ResetState()                                            ' Permission State to be determined; Originally set to Disabled by RefreshControlPermissions()

                    ' Apply State
                    ' - From values specified here to less desired values where the most desired value may coincide with least restrictive; include switches (if required)
                    If (_currentState.Edit) Then .ClientIDSelector.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                    If (_currentState.Edit) Then .ClientIDSelector_Button.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                    If (_currentState.Edit) Then .ParentProjectIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                    ' Without a parent, the parent combo is disabled even for a new project.
                    If (_currentState.HasNoParentProject) Then .ParentProjectIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                    If (_currentState.HasParentProject) Then .ProjectComplexityIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                    If (_currentState.HasParentProject) Then .ProjectComplexityNotesTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                    ' The To tax year stays editable only for a multi-year type; with no type
                    ' selected it is disabled too.
                    If (_currentState.ProjectTypeID_IsNotMultiYear) Then .TaxYearToComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled

                    ' Re-Apply Control Permissions State (due to RefreshControlPermissions invocation)
                    ' - RefreshControlPermissions resets all controls to Disabled, thus remuneration of alternate states must invariably occur
                    ' - Do not pollute RefreshState, since RefreshState/PermissionType.State is the factual state; Re-apply specific control permission state, as related to RefreshControlPermissions
                    .ClientIDSelector.ControlPermissions.ApplyPermissionType()                        ' Must re-apply permission due to RefreshControlPermissions
                    .ClientIDSelector_Button.ControlPermissions.ApplyPermissionType()                 ' Must re-apply permission due to RefreshControlPermissions
                    .ProjectComplexityIDComboBox.ControlPermissions.ApplyPermissionType()                ' Must re-apply permission due to RefreshControlPermissions
                    .ProjectComplexityNotesTextBox.ControlPermissions.ApplyPermissionType()           ' Must re-apply permission due to RefreshControlPermissions
                    .TaxYearToComboBox.ControlPermissions.ApplyPermissionType()                       ' Must re-apply permission due to RefreshControlPermissions
                    .ParentProjectIDComboBox.ControlPermissions.ApplyPermissionType()                 ' Must re-apply permission due to RefreshControlPermissions
                    ' The save button is reset and applied again though no state rule targets it,
                    ' so its outcome rests on its other permission types, such as the modal one
                    ' set by Main_RefreshControlPermissions.
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()                          ' Must re-apply permission due to RefreshControlPermissions

                End With

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Saves only when the save button is Enabled and Main_PreSave returns True; AndAlso means
        ''' Main_PreSave is not called otherwise. ResultCode never leaves True, so each outcome
        ''' below depends on Main_Save's result alone.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

            Dim ResultCode As Boolean = True
            Dim IsWBCodeFixesEtcChanged As Boolean = False

            With _cfg.Fields
                If (.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled) AndAlso _cfg.DataBinder.Main_PreSave Then

                    Dim lResultCode As Boolean = _cfg.DataBinder.Main_Save()

                    ' Determin If changes are substantial to the WB Codes edit grid
                    If lResultCode = True Then
                        ' This flag simply equals Main_Save's result, so totals are recalculated
                        ' after every successful save.
                        IsWBCodeFixesEtcChanged = True
                    End If

                    ' Do Screen Control Actions according to save attempt result
                    If (lResultCode) And (ResultCode) Then
                        ' On success, close-on-save sets DialogResult to OK. Otherwise, unless
                        ' reset-on-save applies, the screen reloads with SpawnParameters.ProjectID
                        ' taken from the ProjectID now in Fields.
                        If _cfg.IsCloseOnSave Then
                            _cfg.DialogForm.DialogResult = DialogResult.OK
                        ElseIf Not _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False
                            _cfg.SpawnParameters.ProjectID = .ProjectID
                            _cfg.Refresh()
                        End If
                    End If

                    ' Re-calcultae project codes & totals if changes are substnatial (when a full save has actually occurred)
                    If (IsWBCodeFixesEtcChanged = True) Then
                        ' Runs after the close or reload step above, even once DialogResult is
                        ' already OK; a failure here only shows a message.
                        _cfg.BusinessLogic.Project_CalcTotals()
                    End If

                    ' Instruct a full refresh if required
                    If (lResultCode) And (ResultCode) AndAlso _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If

                End If

            End With

        End Sub

        ''' <summary>
        ''' Closes at once with DialogResult Cancel; the dirty flag on the data binder is not
        ''' consulted.
        ''' </summary>
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields

                _cfg.DialogForm.DialogResult = DialogResult.Cancel
                _cfg.DialogForm.Close()

            End With

        End Sub

        ''' <summary>
        ''' Runs the Project_CalcTotals procedure for the current ProjectID. On failure it returns
        ''' False and shows the procedure's user message; the error is logged only when it is not a
        ''' validation failure.
        ''' </summary>
        Friend Function Project_CalcTotals() As Boolean

            With _cfg.Fields

                ' Assume Success
                Dim ResultCode As Boolean = True

                ' Setup and Execute Proc
                Dim procResult As DAL.Framework.ProcResult = RENNONOR.DataLayer.Project_CalcTotals.Execute(.ProjectID, Nothing, False, False, Nothing) ' Assume Active, not Perm DB

                ' Check Result
                If procResult.Success = False Then
                    ResultCode = False
                    If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                    MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
                End If

                ' Non-Fatal Result
                Return (ResultCode)

            End With

        End Function

#End Region


    End Class

End Namespace
