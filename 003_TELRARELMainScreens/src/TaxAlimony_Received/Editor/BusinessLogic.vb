' Editor logic for one received-alimony record, working entirely through the shared Configuration,
' which holds the fields, data binder, dialog form and abort flag. The control change handlers
' mark the binder dirty and call Main_RefreshControlPermissions, which uses Main_IsValid to decide
' whether Save is offered. RefreshState builds a State snapshot through GetState and turns it into
' disabled controls. The save, cancel and delete handlers end the dialog or reload the screen.
' Every event handler except the button clicks routes failures into the configuration's
' abort-and-close path.
Namespace TaxAlimony_Received.Editor

    Public Class BusinessLogic

#Region " Declarations "
        ''' <summary>
        ''' Shared screen context, set once by the constructor; every member reads fields, binder
        ''' and dialog through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Snapshot of record flags taken by the last RefreshState; it stays Nothing until
        ''' RefreshState has run once.
        ''' </summary>
        Private _currentState As State
        Private _isDirtyPrevious As Boolean

        ''' <summary>
        ''' Exposes the snapshot built by the last RefreshState rather than recomputing it, so it
        ''' can lag behind the current field values.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property
#End Region

#Region " Constructors "
        ''' <summary>
        ''' Only stores the configuration; no fields are read or state built here.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)

            _cfg = config

        End Sub
#End Region

#Region " Public Interface "
        ''' <summary>
        ''' Maps function keys and Alt shortcuts onto navigation and the Save and Cancel buttons.
        ''' Keys that match none of the branches fall through with no effect.
        ''' </summary>
        Public Sub KeyDown(ByVal e As KeyEventArgs)

            Try

                With _cfg

                    ' F7 moves focus backwards from the active control and F8 moves it forwards;
                    ' the second argument gives the direction.
                    If e.KeyCode = Keys.F7 Then '// F7

                        .SelectNextControl(.Screen.ActiveControl, False)

                    ElseIf e.KeyCode = Keys.F8 Then '// F8

                        .SelectNextControl(.Screen.ActiveControl, True)

                    ElseIf e.KeyCode = Keys.F12 Then

                        ' F12 and F11 only highlight their button; nothing is saved or cancelled
                        ' by them.
                        .Fields.MainSaveButton.Highlight()

                    ElseIf e.Alt And e.KeyCode = Keys.S Then

                        ' Alt+S saves only when the Save button is currently enabled, so the
                        ' shortcut cannot get round a hidden or disabled button.
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then

                            .Fields.MainSaveButton.Select()

                            ' Called through the configuration with no sender or args;
                            ' MainSaveButton_Click re-checks the permission itself before saving.
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)

                        End If

                    ElseIf e.KeyCode = Keys.F11 Then

                        .Fields.MainCancelButton.Highlight()

                    ElseIf e.Alt And e.KeyCode = Keys.C Then

                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then

                            .Fields.MainCancelButton.Select()

                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)

                        End If

                    End If


                End With

            Catch ex As Common.Structures.ScreenDataException
                ' Screen data errors pass their message, parameter text and user-facing message;
                ' any other exception is passed on its own.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                ' The abort flag is read from the configuration, so the critical-error screen also
                ' appears if the flag was already set before this call.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub
        ''' <summary>
        ''' Reloads three flags from the selected tax return into the fields that GetState later
        ''' reads. With no return selected they fall back to False, False and Nothing.
        ''' </summary>
        Public Sub TaxReturnID_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try

                With _cfg.Fields

                    ' Each flag is fetched with its own Get call on the same ID, one lookup per
                    ' value.
                    If .TaxReturnID.HasValue Then
                        .InclSpouse_IsNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_Simple.Fields.INCLSPOUSE_ISNO, True)
                    Else
                        .InclSpouse_IsNo = False
                    End If

                    If .TaxReturnID.HasValue Then
                        .TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL, True)
                    Else
                        .TaxReturnStatusID_IsFinal = False
                    End If

                    If .TaxReturnID.HasValue Then
                        ' VersionNo is read as a nullable Integer and later compared against 1 in
                        ' GetState.
                        .VersionNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Integer?)(Common.DAL.Silos.TaxReturn_Simple.Fields.VERSIONNO, True)
                    Else
                        .VersionNo = Nothing
                    End If

                End With

            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try
        End Sub
        ''' <summary>
        ''' Any edit to the agreement date marks the record dirty and re-evaluates the buttons; the
        ''' three handlers below follow the same pattern.
        ''' </summary>
        Public Sub AgreementDateDatePicker_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try

                With _cfg.Fields

                End With

                ' Setting dirty first matters: Main_RefreshControlPermissions reads this flag to
                ' decide whether Save is shown and how Cancel is captioned.
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Other)

            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub
        Public Sub AlimonyAmtTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try

                With _cfg.Fields

                End With

                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Other)

            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub
        Public Sub CurrencyIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try

                With _cfg.Fields

                End With

                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Other)

            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub
        Public Sub TSJTypeIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try

                With _cfg.Fields

                End With

                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Other)

            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub
        ''' <summary>
        ''' Sets the modal permission layer of the three main buttons from the dirty flag,
        ''' Main_IsValid and whether a record ID exists. RefreshState sets a separate state layer on
        ''' these same buttons.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)

            With _cfg.Fields

                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
                Dim isValid As Boolean = True

                If Not Main_IsValid() Then

                    isValid = False

                End If

                If isDirty <> _isDirtyPrevious Then

                    _isDirtyPrevious = isDirty

                End If

                ' Save is enabled only when there are unsaved edits and every required value is
                ' present. For example, a dirty record with no currency selected leaves Save
                ' hidden.
                If isDirty AndAlso isValid Then

                    .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled

                Else

                    .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden

                End If


                ' A clean screen shows the button's default caption; once edited it reads Cancel,
                ' with the ampersand giving the Alt+C mnemonic.
                If Not isDirty Then

                    .MainCancelButton.ResetCaption()

                Else

                    .MainCancelButton.Caption = "&Cancel"

                End If

                .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled


                ' Delete is offered only for a record that already has an ID, so a new unsaved
                ' record never shows it.
                If .TaxAlimonyID.HasValue Then

                    .MainDeleteButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled

                Else

                    .MainDeleteButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden

                End If

            End With

        End Sub
        ''' <summary>
        ''' Returns False at the first missing required value: tax return, agreement date, amount,
        ''' currency and TSJ type, in that order. Only presence is checked, not ranges.
        ''' </summary>
        Public Function Main_IsValid() As Boolean

            With _cfg.Fields


                If Not .TaxReturnID.HasValue Then

                    Return False
                End If

                If Not .AgreementDateDatePicker.Value.HasValue Then

                    Return False
                End If

                ' The amount is tested for Nothing, unlike the other values, which are tested with
                ' HasValue.
                If .AlimonyAmtTextBox.Value Is Nothing Then

                    Return False
                End If

                If Not .CurrencyIDComboBox.SelectedValue.HasValue Then

                    Return False
                End If

                If Not .TSJTypeIDComboBox.SelectedValue.HasValue Then

                    Return False
                End If

                Return True

            End With

        End Function
#End Region

#Region " State Methods "
        ''' <summary>
        ''' The first two arguments are complements, new record and existing record, both taken from
        ''' whether TaxAlimonyID has a value. The other four flags come from ExactMatch comparisons
        ''' against True or 1.
        ''' </summary>
        Protected Function GetState() As State

            With _cfg.Fields

                Return New State(
                    Not .TaxAlimonyID.HasValue,
                    .TaxAlimonyID.HasValue,
                    Common.Helpers.GeneralHelpers.ExactMatch(.HasProformaData, True),
                    Common.Helpers.GeneralHelpers.ExactMatch(.InclSpouse_IsNo, True),
                    Common.Helpers.GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True),
                    Common.Helpers.GeneralHelpers.ExactMatch(.VersionNo, 1)
                )

            End With

        End Function
        ''' <summary>
        ''' Clears each control's state permission, then disables controls whose flags match, then
        ''' applies the result. The controls disabled here are never re-enabled in this method, so
        ''' several matching conditions act as an OR.
        ''' </summary>
        Public Sub RefreshState() '// Sets the permissions of all controls based on the current state

            Try

                With _cfg.Fields

                    '// Reset State
                    _currentState = GetState()

                    ' Resetting first keeps a disable from an earlier snapshot from carrying over
                    ' when the flags have since changed.
                    .MainSaveButton.ControlPermissions.ResetState()
                    .MainDeleteButton.ControlPermissions.ResetState()

                    .AgreementDateDatePicker.ControlPermissions.ResetState()
                    .AlimonyAmtTextBox.ControlPermissions.ResetState()
                    .CurrencyIDComboBox.ControlPermissions.ResetState()
                    .TSJTypeIDComboBox.ControlPermissions.ResetState()


                    '// Refresh State
                    If _currentState.HasProformaData Then

                        ' Proforma data or a final tax return each lock the agreement date.
                        .AgreementDateDatePicker.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled

                    End If

                    If _currentState.TaxReturnStatusID_IsFinal Then

                        .AgreementDateDatePicker.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled

                    End If

                    If _currentState.TaxReturnStatusID_IsFinal Then

                        .AlimonyAmtTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled

                    End If

                    If _currentState.TaxReturnStatusID_IsFinal Then

                        .CurrencyIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled

                    End If

                    If _currentState.HasProformaData Then

                        .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled

                    End If

                    If _currentState.InclSpouse_IsNo Then

                        ' TSJ type is disabled by any of four conditions: proforma data, spouse
                        ' excluded, final return, or version number 1.
                        .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled

                    End If

                    If _currentState.TaxReturnStatusID_IsFinal Then

                        .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled

                    End If

                    If _currentState.VersionNoEquals1 Then

                        .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled

                    End If

                    If _currentState.TaxReturnStatusID_IsFinal Then

                        ' A final return also disables Save and Delete, so a final return ends
                        ' with the four inputs, Save and Delete all disabled.
                        .MainSaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                        .MainDeleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled

                    End If


                    '// Apply Permissions
                    .AgreementDateDatePicker.ControlPermissions.ApplyPermissionType()
                    ' Cancel is neither reset nor applied here, so state flags never affect it.
                    .AlimonyAmtTextBox.ControlPermissions.ApplyPermissionType()
                    .CurrencyIDComboBox.ControlPermissions.ApplyPermissionType()
                    .TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()

                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                    .MainDeleteButton.ControlPermissions.ApplyPermissionType()

                End With

            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub
#End Region

#Region " Button Events "
        ''' <summary>
        ''' Saves only when the button is enabled and PreSave passes. After a successful save it
        ''' either closes the dialog with OK or reinitialises and refreshes the screen.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As System.Object, e As System.EventArgs)
            Dim unqSave As Boolean = True

            With _cfg.Fields

                If .MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then

                    ' A False from PreSave stops the save before Main_Save runs, and nothing else
                    ' changes.
                    If _cfg.DataBinder.Main_PreSave() Then

                        Dim dbSave As Boolean = _cfg.DataBinder.Main_Save()

                        If dbSave And unqSave Then

                            If _cfg.IsCloseOnSave Then

                                ' Close-on-save returns OK to the caller. If reset-on-save is also
                                ' set, the second block below still refreshes the screen.
                                _cfg.DialogForm.DialogResult = DialogResult.OK

                            ElseIf Not _cfg.IsResetOnSave Then

                                ' Clearing IsInitialised makes the following Refresh reload the
                                ' screen instead of keeping the current contents.
                                _cfg.IsInitialised = False

                                ' The saved record's ID is put into the spawn parameters so the
                                ' refresh reopens that same record.
                                _cfg.SpawnParameters.TaxAlimonyID = .TaxAlimonyID

                                _cfg.Refresh()

                            End If

                        End If

                        ' Reset-on-save refreshes without passing the ID on, unlike the branch
                        ' above.
                        If dbSave And unqSave AndAlso _cfg.IsResetOnSave Then

                            _cfg.IsInitialised = False

                            _cfg.Refresh()

                        End If

                    End If

                End If

            End With
        End Sub
        ''' <summary>
        ''' Always ends the dialog with a Cancel result, whether or not there are unsaved edits.
        ''' </summary>
        Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

            With _cfg.Fields


                _cfg.DialogForm.DialogResult = DialogResult.Cancel

                _cfg.DialogForm.Close()

            End With

        End Sub
        ''' <summary>
        ''' Asks for confirmation before deleting; the dialog closes with OK only when the data
        ''' binder reports success.
        ''' </summary>
        Public Sub DeleteButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

            With _cfg.Fields


                ' AndAlso means Delete runs only after a Yes; a No, or a failed delete, leaves the
                ' dialog open.
                If Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = Windows.Forms.DialogResult.Yes AndAlso _cfg.DataBinder.Delete() Then

                    _cfg.DialogForm.DialogResult = DialogResult.OK

                End If

            End With

        End Sub
#End Region

    End Class

End Namespace
