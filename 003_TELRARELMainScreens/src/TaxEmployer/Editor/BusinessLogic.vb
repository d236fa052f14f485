' Drives the employer editor dialog. It reacts to control changes, works out which inputs and
' buttons are usable, and handles save, cancel, delete and the address sub-dialog. Most
' field-change handlers mark the data binder dirty and call Main_RefreshControlPermissions, which
' uses Main_IsValid to decide whether Save is enabled. RefreshState works separately: it takes a
' State snapshot from GetState and puts read-only or disabled state permissions onto the controls.
' Handlers share one error pattern: exceptions are recorded on the configuration through
' SetAbortAndClose, and the Finally block hands the screen to MainForm.ScreenCriticalError
' whenever that abort flag is set.
Imports RalnoRo.WinForms.Base
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security

Namespace TaxEmployer.Editor
    ''' <summary>
    ''' Holds no screen data of its own. Every field value, the data binder and the dialog form are
    ''' reached through the configuration, and the only other state is the last State computed by
    ''' RefreshState.
    ''' </summary>
    Public Class BusinessLogic


        ''' <summary>
        ''' Single link to the screen's fields, binder, dialog form and spawn parameters; it is set
        ''' once in the constructor and never replaced.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Holds whatever RefreshState last assigned; no other method in this class writes it.
        ''' </summary>
        Private _currentState As State


        ''' <summary>
        ''' Returns the stored snapshot without recomputing it, so it lags behind field changes
        ''' until RefreshState runs again.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property


        ''' <summary>
        ''' Only stores the configuration and reads nothing from it, so later handlers always see
        ''' the configuration's values at the time they run.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)

            _cfg = config
        End Sub


        ''' <summary>
        ''' Opens the address editor seeded with the current employer address ID and, unless it is
        ''' cancelled, adopts the address ID the child dialog returns.
        ''' </summary>
        Public Sub MAIN_EDITEMPLOYERADDRESSBUTTON_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim cfg = _cfg
            Dim fld = cfg.Fields

            Dim sr = App.MainForm.OpenDialog(GetType(Screens.Address.Editor.Configuration), New Screens.Address.Editor.SpawnParameters With {
                                             .AddressID = _cfg.Fields.EmployerAddressID})
            Dim fld_Child As Screens.Address.Editor.Fields = DirectCast(sr.Fields, Screens.Address.Editor.Fields)

            ' Any result other than Cancel is accepted, so the child's AddressID is copied back
            ' and the form is marked dirty even if the ID is unchanged.
            If sr.Result <> DialogResult.Cancel Then
                fld.EmployerAddressID = fld_Child.AddressID

                ' The address-changed handler is called directly so the full address text is
                ' reloaded for the new ID before validity is rechecked; Main_IsValid fails while
                ' that text is Nothing.
                _cfg.BusinessLogic.EmployerAddressID_TextChanged(sender, e)
                _cfg.DataBinder.IsDirty = True
                ' Permissions are refreshed last so the Save check sees both the dirty flag and
                ' the reloaded address text.
                _cfg.BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.TriggeredByInternalControlChange)
            End If
        End Sub


        Public Sub KeyDown(ByVal e As KeyEventArgs)
            Try
                With _cfg
                    ' F7 and F8 pass False and True to SelectNextControl for the currently active
                    ' control.
                    If e.KeyCode = Keys.F7 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

                    ElseIf e.KeyCode = Keys.F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

                    ElseIf e.KeyCode = Keys.F12 Then
                        ' F12 and F11 only highlight Save or Cancel; unlike Alt+S and Alt+C, they
                        ' never run the click handlers.
                        _cfg.Fields.MainSaveButton.Highlight()

                    ElseIf (e.Alt And e.KeyCode = Keys.S) Then
                        ' Alt+S runs the save handler only while Save is Enabled, and the button
                        ' is selected first so focus moves to it before the save logic runs.
                        If (.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled) Then
                            .Fields.MainSaveButton.Select()
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If

                    ElseIf e.KeyCode = Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()

                    ElseIf (e.Alt And e.KeyCode = Keys.C) Then
                        If (.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled) Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With
            Catch ex As ScreenDataException
                ' ScreenDataException supplies its own parameter text and user-facing message,
                ' which are passed on; any other exception is recorded with the exception alone.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Runs after either catch, so a failure in any shortcut path ends in the screen's
                ' critical-error handling.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub


        Public Sub EmployerAddressID_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields

                    ' Keeps the displayed full address in step with EmployerAddressID: it fetches
                    ' the FULLADDRESS value for the ID, or clears the text when there is no ID.
                    If .EmployerAddressID.HasValue Then
                        .EmployerFullAddressTextBox.Value = RENNONOR.DataLayer.Address.Get(.EmployerAddressID, Nothing).GetSingleValue(Of String)(TELRAREL.Common.DAL.Silos.Address.Fields.FULLADDRESS, True)
                    Else
                        .EmployerFullAddressTextBox.Value = Nothing
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub


        Public Sub HasNoProformaData_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields

                    ' The asterisk appears only when HasNoProformaData equals True; False and an
                    ' empty value both show the plain caption. Main_IsValid requires a start date
                    ' in that same True case.
                    If .HasNoProformaData = True Then
                        .EmploymentStartDateDatePicker_Label.Caption = "Employment Start Date: *"
                    Else
                        .EmploymentStartDateDatePicker_Label.Caption = "Employment Start Date: "
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub


        Public Sub TaxReturnID_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields

                    ' Loads three tax-return values that GetState later reads. Each value makes
                    ' its own data-layer Get for the same ID, so one change causes three lookups.
                    ' Without an ID they fall back to False, False and Nothing.
                    If .TaxReturnID.HasValue Then
                        .InclSpouse_IsNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_Simple.Fields.INCLSPOUSE_ISNO, True)
                    Else
                        .InclSpouse_IsNo = False
                    End If

                    If .TaxReturnID.HasValue Then
                        .TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(TELRAREL.Common.DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL, True)
                    Else
                        .TaxReturnStatusID_IsFinal = False
                    End If

                    If .TaxReturnID.HasValue Then
                        .VersionNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_Simple.Fields.VERSIONNO, True)
                    Else
                        .VersionNo = Nothing
                    End If
                End With
            Catch ex As ScreenDataException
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
        ''' Same shape as the other simple change handlers: mark the form dirty, then re-evaluate
        ''' Save, Cancel and Delete. It does not call RefreshState.
        ''' </summary>
        Public Sub DefaultCurrencyIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    ' Default control change code:
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.TriggeredByInternalControlChange)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub


        Public Sub EmployerNameTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    ' Default control change code:
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.TriggeredByInternalControlChange)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub


        Public Sub EmployerTypeIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields

                    If Not .EmployerTypeIDComboBox.SelectedValue.HasValue Then .OtherEmployerTypeNameTextBox.Value = Nothing

                    If .EmployerTypeIDComboBox.SelectedValue.HasValue Then .OtherEmployerTypeNameTextBox.Value = Nothing
                    ' Default control change code:
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.TriggeredByInternalControlChange)
                    ' Unlike most change handlers, this one also rebuilds state permissions.
                    ' GetState reads the selected employer type's ISOTHER field to decide whether
                    ' the other-type name box is read-only.
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub


        Public Sub EmploymentEndDateDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    ' Default control change code:
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.TriggeredByInternalControlChange)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub


        Public Sub EmploymentStartDateDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    ' Default control change code:
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.TriggeredByInternalControlChange)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub


        Public Sub OtherEmployerTypeNameTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    ' Default control change code:
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.TriggeredByInternalControlChange)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub


        Public Sub TSJTypeIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    ' Default control change code:
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.TriggeredByInternalControlChange)
                End With
            Catch ex As ScreenDataException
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
        ''' Sets the modal permission layer of the three main buttons from the dirty flag and
        ''' Main_IsValid. Example: a new record with edits and every required value set gets Save
        ''' enabled, Cancel captioned &amp;Cancel, and Delete disabled because TaxEmployerID has no
        ''' value.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
            ' Static local: it keeps the dirty flag from the previous call, one copy per
            ' BusinessLogic instance.
            Static Main_IsDirty As Boolean

            With _cfg.Fields
                Dim dirty As Boolean = _cfg.DataBinder.IsDirty
                Dim isValid = True

                ' Validity is evaluated on every refresh, even on a clean form, because the Save
                ' rule combines it with the dirty flag.
                If Not Main_IsValid() Then
                    isValid = False
                End If

                If dirty <> Main_IsDirty Then

                    Main_IsDirty = dirty
                End If
                ' Save button enabled if:
                '   The Business Layer is valid 
                '		AND [
                '			( the form is dirty (the user has made changes) 
                '			]
                If dirty AndAlso isValid <> False Then
                    ' Only the modal layer is written here; RefreshState writes the state layer on
                    ' the same ControlPermissions objects.
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                ' title of Cancel button changes from &Cancel to &Close with no changes:
                If dirty = False Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If

                ' Cancel stays enabled whether or not the form is dirty, so the dialog can always
                ' be left.
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

                ' Delete button enabled if we have a primary key
                If .TaxEmployerID.HasValue Then
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

            End With
        End Sub


        ''' <summary>
        ''' Returns False at the first missing required value, in the order listed, and True only
        ''' when every check passes.
        ''' </summary>
        Public Function Main_IsValid() As Boolean
            With _cfg.Fields
                ' Save button enabled if
                '   All linked fields are not null and 
                '	[
                '		(The HasNoProFormaData Checkbox is ticked)  and/or
                '		(The EmploymentStartDate TextBox has a Valid Date)
                '	]

                If Not .EmployerAddressID.HasValue Then Return False
                If Not .TaxReturnID.HasValue Then Return False
                If Not .DefaultCurrencyIDComboBox.SelectedValue.HasValue Then Return False
                If .EmployerNameTextBox.Value Is Nothing Then Return False
                If Not .EmployerTypeIDComboBox.SelectedValue.HasValue Then Return False

                Dim HasProFormaDataBool As Boolean? = .HasNoProformaData

                ' Trace of the start-date rule: HasNoProformaData True with no start date returns
                ' False; True with a date passes, and so does False. An empty value enters the
                ' outer If, but the inner HasValue test keeps it from failing.
                If Not HasProFormaDataBool.HasValue OrElse HasProFormaDataBool.Value Then
                    If Not .EmploymentStartDateDatePicker.Value.HasValue AndAlso HasProFormaDataBool.HasValue Then
                        Return False
                    End If
                End If

                If Not .TSJTypeIDComboBox.SelectedValue.HasValue Then Return False
                ' The full address text is filled by EmployerAddressID_TextChanged, so an address
                ' ID whose lookup yields Nothing still fails validation here.
                If .EmployerFullAddressTextBox.Value Is Nothing Then Return False
                Return True
            End With
        End Function


        ''' <summary>
        ''' Builds a State snapshot from the current fields; the argument order must match the State
        ''' constructor. The first two flags are complements, one for a record without TaxEmployerID
        ''' and one for a record with it. The third is True when no employer type is selected, and
        ''' OrElse then skips the SelectedDataRow lookup. Otherwise it depends on the selected row's
        ''' ISOTHER field. VersionNo is compared with 1.
        ''' </summary>
        Protected Function GetState() As State
            Dim cfg = _cfg
            Dim fld = cfg.Fields

            Return New State(Not fld.TaxEmployerID.HasValue,
                             fld.TaxEmployerID.HasValue,
                             (Not fld.EmployerTypeIDComboBox.SelectedValue.HasValue) OrElse (Not GeneralHelpers.ExactMatch(fld.EmployerTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.EmployerType.Fields.ISOTHER), True)),
                             GeneralHelpers.ExactMatch(fld.HasProformaData, True),
                             GeneralHelpers.ExactMatch(fld.InclSpouse_IsNo, True),
                             GeneralHelpers.ExactMatch(fld.TaxReturnStatusID_IsFinal, True),
                             GeneralHelpers.ExactMatch(fld.VersionNo, 1))
        End Function


        ''' <summary>
        ''' Recomputes _currentState and rebuilds state permissions from scratch: all ten controls
        ''' are reset, restrictions are added rule by rule, and then each control's permission is
        ''' applied.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    ' The snapshot is taken before the resets, so every rule below reads the same
                    ' state.
                    _currentState = GetState()
                    ' reset all permission level to ReadWriteEnabled
                    .MainSaveButton.ControlPermissions.ResetState()
                    .MainDeleteButton.ControlPermissions.ResetState()
                    .DefaultCurrencyIDComboBox.ControlPermissions.ResetState()
                    .EmployerNameTextBox.ControlPermissions.ResetState()
                    .EmployerTypeIDComboBox.ControlPermissions.ResetState()
                    .EmploymentEndDateDatePicker.ControlPermissions.ResetState()
                    .EmploymentStartDateDatePicker.ControlPermissions.ResetState()
                    .OtherEmployerTypeNameTextBox.ControlPermissions.ResetState()
                    .TSJTypeIDComboBox.ControlPermissions.ResetState()
                    .Main_EditEmployerAddressButton.ControlPermissions.ResetState()

                    ' Each rule writes ReadOnly, or Disabled for the address button, and no
                    ' control gets two different types. The order of these blocks therefore does
                    ' not change the result. A final tax return locks every one of the ten
                    ' controls.
                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .DefaultCurrencyIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    If _currentState.HasProformaData Then
                        .EmployerNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .EmployerNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .EmployerTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .EmploymentEndDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    If _currentState.HasProformaData Then
                        .EmploymentStartDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .EmploymentStartDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    ' The other-type name box stays editable only when the selected employer type
                    ' has ISOTHER set and the return is not final.
                    If _currentState.EmployerTypeID_IsNotOther Then
                        .OtherEmployerTypeNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .OtherEmployerTypeNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    ' The TSJ type combo is locked by any one of four conditions: proforma data,
                    ' InclSpouse_IsNo, a final return, or VersionNo equal to 1.
                    If _currentState.HasProformaData Then
                        .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    If _currentState.InclSpouse_IsNo Then
                        .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    If _currentState.VersionNoEquals1 Then
                        .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    If _currentState.TaxReturnStatusID_IsFinal Then
                        ' On a final return, Save and Delete become ReadOnly rather than Disabled.
                        .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                        .MainDeleteButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    If _currentState.HasProformaData Then
                        ' The address button is the only control given Disabled instead of
                        ' ReadOnly, by either of its two rules.
                        .Main_EditEmployerAddressButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If

                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .Main_EditEmployerAddressButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    ' now apply most restrictive PermissionType:
                    .DefaultCurrencyIDComboBox.ControlPermissions.ApplyPermissionType()
                    ' Each of the ten controls reset above is applied exactly once in this list.
                    .EmployerNameTextBox.ControlPermissions.ApplyPermissionType()
                    .EmployerTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                    .EmploymentEndDateDatePicker.ControlPermissions.ApplyPermissionType()
                    .EmploymentStartDateDatePicker.ControlPermissions.ApplyPermissionType()
                    .OtherEmployerTypeNameTextBox.ControlPermissions.ApplyPermissionType()
                    .TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                    .Main_EditEmployerAddressButton.ControlPermissions.ApplyPermissionType()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                    .MainDeleteButton.ControlPermissions.ApplyPermissionType()
                End With
            Catch ex As ScreenDataException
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
        ''' Saves only when Save is currently Enabled and Main_PreSave returns True. After a
        ''' successful Main_Save the dialog either closes with OK, reloads the same record, or
        ''' resets.
        ''' </summary>
        Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim formIsValid As Boolean = True
            Dim saved As Boolean

            With _cfg.Fields

                If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                    If _cfg.DataBinder.Main_PreSave() Then
                        saved = _cfg.DataBinder.Main_Save()

                        If saved And formIsValid Then
                            ' Example: with IsCloseOnSave True, only DialogResult OK is set here.
                            ' With both flags False, the saved TaxEmployerID is stored in
                            ' SpawnParameters before Refresh so the same record is shown again.
                            ' With IsResetOnSave True, this reload branch is skipped and the block
                            ' below handles it.
                            If _cfg.IsCloseOnSave Then
                                _cfg.DialogForm.DialogResult = DialogResult.OK
                            ElseIf Not _cfg.IsResetOnSave Then
                                _cfg.IsInitialised = False
                                _cfg.SpawnParameters.TaxEmployerID = .TaxEmployerID
                                _cfg.Refresh()
                            End If
                        End If

                        ' Reset path: Refresh runs without updating the TaxEmployerID spawn
                        ' parameter. If IsCloseOnSave is also True, this still runs after
                        ' DialogResult has been set to OK.
                        If saved And formIsValid And _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False
                            _cfg.Refresh()
                        End If
                    End If
                End If
            End With
        End Sub


        Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            With _cfg.Fields
                ' Closes with DialogResult Cancel and no prompt about unsaved edits; nothing is
                ' saved on this path.
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
                _cfg.DialogForm.Close()
            End With
        End Sub


        Public Sub DeleteButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            With _cfg.Fields

                ' Only a Yes answer followed by a successful DataBinder.Delete sets DialogResult
                ' OK. A failed delete leaves the dialog open, and this method shows no message.
                If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = DialogResult.Yes Then

                    If _cfg.DataBinder.Delete() Then
                        _cfg.DialogForm.DialogResult = DialogResult.OK
                    End If
                End If
            End With
        End Sub
    End Class
End Namespace
