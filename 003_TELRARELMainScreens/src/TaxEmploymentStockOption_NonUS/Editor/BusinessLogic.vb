' Drives an editor dialog for one non-US employment stock option record: it handles key presses
' and field edits, decides which controls and buttons can be used, and runs save, cancel and
' delete. Every control handler takes the same path: it marks the shared DataBinder dirty, then
' recomputes the Save, Cancel and Delete buttons through Main_RefreshControlPermissions, which
' asks Main_IsValid whether every required field is filled. A change of tax return or compensation
' type also looks up flags in the data layer and stores them on the shared Fields object, where
' Main_IsValid and GetState later read them. RefreshState turns those values into a State snapshot
' and per-control disabled settings. Most handlers send any exception to the configuration's
' abort-and-close flag and then show a critical screen error.
Imports TELRAREL.Common
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Settings

Namespace TaxEmploymentStockOption_NonUS.Editor
    Public Class BusinessLogic

#Region " GLOBAL HOUSEKEEPING OBJECTS "

        ''' <summary>
        ''' Shared screen configuration passed to the constructor. It carries the fields, data
        ''' binder, dialog form and abort flag that every method below works through.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Last snapshot built by RefreshState. It stays unset until RefreshState first runs.
        ''' </summary>
        Private _currentState As State

        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

#End Region

#Region " NEW "

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

#End Region

#Region " EVENT HOOKS "

        ''' <summary>
        ''' Maps keys to actions. F7 and F8 move focus backwards and forwards from the active
        ''' control, and F12 and F11 only highlight Save or Cancel. Alt+S and Alt+C actually run
        ''' Save or Cancel. The branches are tested in order, so a key that matches an earlier
        ''' branch never reaches a later one.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)

            Try
                With _cfg

                    If e.KeyCode = Keys.F7 Then

                        _cfg.SelectNextControl(CType(_cfg.Screen.ActiveControl, Control), False)

                    ElseIf e.KeyCode = Keys.F8 Then

                        _cfg.SelectNextControl(CType(_cfg.Screen.ActiveControl, Control), True)

                    ElseIf e.KeyCode = Keys.F12 Then

                        .Fields.MainSaveButton.Highlight()

                    ElseIf e.Alt And e.KeyCode = Keys.S Then

                        ' Alt+S acts only when Save's current permission is Enabled. It therefore
                        ' cannot bypass the dirty-and-valid rule applied in
                        ' Main_RefreshControlPermissions. Focus moves to the button before the
                        ' save handler runs.
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.MainSaveButton.Select()
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If

                    ElseIf e.KeyCode = Keys.F11 Then

                        .Fields.MainCancelButton.Highlight()

                    ElseIf e.Alt And e.KeyCode = Keys.C Then

                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If

                    End If

                End With

            Catch ex As ScreenDataException
                ' Screen data failures carry parameter text and a user message, so they are passed
                ' on in full; any other exception is passed on its own. In both cases the Finally
                ' block shows the critical error once the abort flag is set.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' This runs whether or not an exception occurred, so an abort flag set anywhere
                ' before this point also triggers the critical error here.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Rebuilds the employer choice whenever the tax return changes. The old selection is
        ''' cleared first because it belonged to the previous return. The list is then reloaded for
        ''' the new return, or the combo box is disabled when there is no return. The handler also
        ''' refreshes the final-status flag that RefreshState uses to lock the form.
        ''' </summary>
        Public Sub TaxReturnID_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    .TaxEmployerIDComboBox.SelectedValue = Nothing
                    If .TaxReturnID IsNot Nothing Then
                        .TaxEmployerIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                        ' The load result is kept in the SCREENDATA cache item. If the load fails,
                        ' a ScreenDataException built from that item is thrown, and the Catch
                        ' below turns it into abort-and-close.
                        SCREENDATA.TaxEmployerIDComboBox_CACHEITEM = RENNONOR.DataLayer.TaxEmployer_SimpleList.Get(Nothing, .TaxReturnID)
                        If SCREENDATA.TaxEmployerIDComboBox_CACHEITEM.Success Then
                            ' The suppress flag is raised only for the duration of Initialize,
                            ' which fills the list using the employer ID as the value and the
                            ' employer name as the display text.
                            WFSV.IsSuppressEvents = True
                            .TaxEmployerIDComboBox.Initialize(SCREENDATA.TaxEmployerIDComboBox_CACHEITEM.Data,
                                                              DAL.Silos.TaxEmployer_SimpleList.Fields.TAXEMPLOYERID,
                                                              DAL.Silos.TaxEmployer_SimpleList.Fields.EMPLOYERNAME)
                            WFSV.IsSuppressEvents = False
                        Else
                            Throw New ScreenDataException(SCREENDATA.TaxEmployerIDComboBox_CACHEITEM)
                        End If
                    Else
                        ' With no tax return there is nothing to choose from, so the combo box is
                        ' disabled through its dependency permission. This is a separate layer
                        ' from the modal and state permissions set elsewhere.
                        .TaxEmployerIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
                    End If
                    If .TaxReturnID IsNot Nothing Then
                        ' With no tax return the final flag falls back to False, so the return's
                        ' status does not lock the form.
                        .TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL)
                    Else
                        .TaxReturnStatusID_IsFinal = False
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Order matters here. Both flags are written to Fields before the caption updaters and
        ''' before Main_RefreshControlPermissions, because the captions and Main_IsValid both read
        ''' them. For example, picking a type whose ISOTHER is True sets IsOther and adds an
        ''' asterisk to the Other Description label. Save then stays hidden until that text box has
        ''' a value.
        ''' </summary>
        Public Sub CompensationTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields
                    ' The exercise date and other description are cleared on every change, whether
                    ' or not a type is now selected, so values entered for the previous type are
                    ' not carried over.
                    If .CompensationTypeIDComboBox.SelectedValue Is Nothing Then .ExerciseDateDatePicker.Value = Nothing
                    If .CompensationTypeIDComboBox.SelectedValue IsNot Nothing Then .ExerciseDateDatePicker.Value = Nothing
                    If .CompensationTypeIDComboBox.SelectedValue Is Nothing Then .OtherCompensationTypeNameTextBox.Value = Nothing
                    If .CompensationTypeIDComboBox.SelectedValue IsNot Nothing Then .OtherCompensationTypeNameTextBox.Value = Nothing
                    If .CompensationTypeIDComboBox.SelectedValue IsNot Nothing Then
                        ' Each flag needs its own CompensationType lookup by the selected ID. With
                        ' nothing selected, both flags are False.
                        .IsNotRestrictedStockUnits = RENNONOR.DataLayer.CompensationType.Get(
                                            .CompensationTypeIDComboBox.SelectedValue).GetSingleValue(Of Boolean)(DAL.Silos.CompensationType.Fields.ISNOTRESTRICTEDSTOCKUNITS)
                    Else
                        .IsNotRestrictedStockUnits = False
                    End If
                    IsNotRestrictedStockUnits_TextChanged(sender, e)
                    If .CompensationTypeIDComboBox.SelectedValue IsNot Nothing Then
                        .IsOther = RENNONOR.DataLayer.CompensationType.Get(
                                            .CompensationTypeIDComboBox.SelectedValue).GetSingleValue(Of Boolean)(DAL.Silos.CompensationType.Fields.ISOTHER)
                    Else
                        .IsOther = False
                    End If
                    IsOther_TextChanged(sender, e)
                    ' The dirty flag is set before the permission refresh so that Save can become
                    ' Enabled in the same pass.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.ControlValueChange)
                    ' RefreshState runs after the permission refresh, so the state-based disabling
                    ' reflects the newly chosen type.
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' The value-change handlers from here on share one pattern: mark the binder dirty and
        ''' recompute the button permissions. Save therefore appears as soon as the last required
        ''' field is filled.
        ''' </summary>
        Public Sub CurrencyIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.ControlValueChange)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub ExerciseDateDatePicker_ValueChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.ControlValueChange)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub ExercisePriceTextBox_TextChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.ControlValueChange)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub GrantDateDatePicker_ValueChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.ControlValueChange)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub GrantPriceTextBox_TextChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.ControlValueChange)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub NoOfSharesTextBox_TextChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.ControlValueChange)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub OtherCompensationTypeNameTextBox_TextChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.ControlValueChange)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub VestDateDatePicker_ValueChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.ControlValueChange)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Despite its name, this only sets the Exercise Date caption from the
        ''' IsNotRestrictedStockUnits flag. The asterisk marks the field as required, matching the
        ''' rule in Main_IsValid. The compensation type handler calls it directly.
        ''' </summary>
        Public Sub IsNotRestrictedStockUnits_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If .IsNotRestrictedStockUnits Then
                        .ExerciseDateDatePicker_Label.Caption = "Exercise Date: *"
                    Else
                        .ExerciseDateDatePicker_Label.Caption = "Exercise Date: "
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Sets the Other Description caption from IsOther in the same way, matching the IsOther
        ''' rule in Main_IsValid.
        ''' </summary>
        Public Sub IsOther_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If .IsOther Then
                        .OtherCompensationTypeNameTextBox_Label.Caption = "Other Description: *"
                    Else
                        .OtherCompensationTypeNameTextBox_Label.Caption = "Other Description: "
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub TaxEmployerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.ControlValueChange)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

#Region " CONTROL PERMISSIONS "

        ''' <summary>
        ''' Holds the dirty flag seen at the last permission refresh.
        ''' </summary>
        Private lastIsDirty As Boolean

        ''' <summary>
        ''' Sets only the modal permission layer of the three buttons. Save is Enabled only when the
        ''' binder is dirty and Main_IsValid passes; otherwise it is Hidden. Cancel is always
        ''' Enabled and reads "&amp;Cancel" while there are unsaved changes, or its default caption
        ''' otherwise. Delete is shown only for a record that already has an ID.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

            With _cfg.Fields

                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
                Dim isValid As Boolean = True

                If Not Main_IsValid() Then isValid = False

                If isDirty <> lastIsDirty Then lastIsDirty = isDirty

                If isDirty AndAlso isValid Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                If isDirty Then
                    .MainCancelButton.Caption = "&Cancel"
                Else
                    .MainCancelButton.ResetCaption()
                End If
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

                If .TaxEmploymentStockOptionID IsNot Nothing Then
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If


            End With

        End Sub

        ''' <summary>
        ''' Returns False at the first missing required value, checking in a fixed order. The
        ''' exercise date is required only when IsNotRestrictedStockUnits is set, and the other
        ''' description only when IsOther is set. Every other listed control must always have a
        ''' value. For example, a type with both flags False and all other fields filled is valid
        ''' even with an empty exercise date.
        ''' </summary>
        Public Function Main_IsValid() As Boolean
            With _cfg.Fields
                If .CompensationTypeIDComboBox.SelectedValue Is Nothing Then
                    Return False
                ElseIf .CurrencyIDComboBox.SelectedValue Is Nothing Then
                    Return False
                ElseIf .IsNotRestrictedStockUnits AndAlso .ExerciseDateDatePicker.Value Is Nothing Then
                    Return False
                ElseIf .ExercisePriceTextBox.Value Is Nothing Then
                    Return False
                ElseIf .GrantDateDatePicker.Value Is Nothing Then
                    Return False
                ElseIf .GrantPriceTextBox.Value Is Nothing Then
                    Return False
                ElseIf .NoOfSharesTextBox.Value Is Nothing Then
                    Return False
                ElseIf .IsOther AndAlso .OtherCompensationTypeNameTextBox.Value Is Nothing Then
                    Return False
                ElseIf .VestDateDatePicker.Value Is Nothing Then
                    Return False
                ElseIf .TaxEmployerIDComboBox.SelectedValue Is Nothing Then
                    Return False
                End If
            End With

            Return True
        End Function

#End Region

#Region " REFRESH STATE "

        ''' <summary>
        ''' Builds the State from five values. The first and fourth record whether the record lacks
        ''' or has an ID. The rest come from ExactMatch against True on the selected row's ISOTHER
        ''' (negated) and ISRESTRICTEDSTOCKUNITS columns and on the final flag. The OrElse guards
        ''' mean SelectedDataRow is read only when a type is selected; with none selected, the
        ''' second and third values are True. The restricted-stock-unit value here comes from a
        ''' different column than the ISNOTRESTRICTEDSTOCKUNITS flag that Main_IsValid uses.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Return New State((.TaxEmploymentStockOptionID Is Nothing),
                                 (.CompensationTypeIDComboBox.SelectedValue Is Nothing) OrElse Not GeneralHelpers.ExactMatch(.CompensationTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(DAL.Silos.CompensationType.Fields.ISOTHER), True),
                                 (.CompensationTypeIDComboBox.SelectedValue Is Nothing) OrElse GeneralHelpers.ExactMatch(.CompensationTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(DAL.Silos.CompensationType.Fields.ISRESTRICTEDSTOCKUNITS), True),
                                 (.TaxEmploymentStockOptionID IsNot Nothing),
                                 GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True))
            End With
        End Function

        ''' <summary>
        ''' For each listed control, the order is reset, then apply the Disabled conditions, then
        ''' apply the result. The conditions only ever set Disabled and never Enabled, so any
        ''' control not matched below keeps whatever the other permission layers give it.
        ''' </summary>
        Public Sub RefreshState()

            Try
                With _cfg.Fields

                    _currentState = GetState()

                    .MainSaveButton.ControlPermissions.ResetState()
                    .MainDeleteButton.ControlPermissions.ResetState()
                    .CompensationTypeIDComboBox.ControlPermissions.ResetState()
                    .CurrencyIDComboBox.ControlPermissions.ResetState()
                    .ExerciseDateDatePicker.ControlPermissions.ResetState()
                    .ExercisePriceTextBox.ControlPermissions.ResetState()
                    .GrantDateDatePicker.ControlPermissions.ResetState()
                    .GrantPriceTextBox.ControlPermissions.ResetState()
                    .NoOfSharesTextBox.ControlPermissions.ResetState()
                    .OtherCompensationTypeNameTextBox.ControlPermissions.ResetState()
                    .VestDateDatePicker.ControlPermissions.ResetState()
                    .TaxEmployerIDComboBox.ControlPermissions.ResetState()

                    If _currentState.TaxReturnStatusID_IsFinal Then .CompensationTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    If _currentState.TaxReturnStatusID_IsFinal Then .CurrencyIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    ' A control covered by more than one condition is simply set to Disabled more
                    ' than once. For example, the exercise date of a restricted stock unit type on
                    ' a final return is disabled by either line.
                    If _currentState.CompensationTypeID_IsRestrictedStockUnits Then .ExerciseDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    If _currentState.TaxReturnStatusID_IsFinal Then .ExerciseDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    If _currentState.TaxReturnStatusID_IsFinal Then .ExercisePriceTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    If _currentState.TaxReturnStatusID_IsFinal Then .GrantDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    If _currentState.TaxReturnStatusID_IsFinal Then .GrantPriceTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    If _currentState.TaxReturnStatusID_IsFinal Then .NoOfSharesTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    If _currentState.CompensationTypeID_IsNotOther Then .OtherCompensationTypeNameTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    If _currentState.TaxReturnStatusID_IsFinal Then .OtherCompensationTypeNameTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    ' Once Edit is set, the employer can no longer be changed. On a final return,
                    ' Save and Delete are disabled along with every input.
                    If _currentState.Edit Then .TaxEmployerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    If _currentState.TaxReturnStatusID_IsFinal Then .TaxEmployerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    If _currentState.TaxReturnStatusID_IsFinal Then .VestDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                        .MainDeleteButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If

                    ' ApplyPermissionType is called only after all the state changes, and it also
                    ' covers Save and Delete.
                    .CompensationTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                    .CurrencyIDComboBox.ControlPermissions.ApplyPermissionType()
                    .ExerciseDateDatePicker.ControlPermissions.ApplyPermissionType()
                    .ExercisePriceTextBox.ControlPermissions.ApplyPermissionType()
                    .GrantDateDatePicker.ControlPermissions.ApplyPermissionType()
                    .GrantPriceTextBox.ControlPermissions.ApplyPermissionType()
                    .NoOfSharesTextBox.ControlPermissions.ApplyPermissionType()
                    .OtherCompensationTypeNameTextBox.ControlPermissions.ApplyPermissionType()
                    .VestDateDatePicker.ControlPermissions.ApplyPermissionType()
                    .TaxEmployerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                    .MainDeleteButton.ControlPermissions.ApplyPermissionType()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

#Region " COMMON BUTTON ROUTINES "

        ''' <summary>
        ''' Saves only when Save is currently Enabled and Main_PreSave returns True. After a
        ''' successful save, IsCloseOnSave ends the dialog with OK. Otherwise, unless IsResetOnSave
        ''' is set, the screen is reinitialised with the current record ID placed in the spawn
        ''' parameters before Refresh.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

            Dim isModalResult As Boolean = True
            With _cfg.Fields

                ' PRE-SAVE EVENT (INCLUDING VALIDATION)
                If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso _cfg.DataBinder.Main_PreSave() Then

                    ' ENACT SAVE
                    Dim isSaved As Boolean = _cfg.DataBinder.Main_Save()

                    ' POST-SAVE (NON-HOUSEKEEPING)
                    If isSaved And isModalResult Then
                        If _cfg.IsCloseOnSave Then
                            _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
                        ElseIf Not _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False
                            _cfg.SpawnParameters.TaxEmploymentStockOptionID = .TaxEmploymentStockOptionID
                            _cfg.Refresh()
                        End If
                    End If
                    ' IsResetOnSave reinitialises without setting an ID. This runs after the
                    ' branch above, so when IsCloseOnSave and IsResetOnSave are both set, the
                    ' result is set to OK and Refresh is still called.
                    If isSaved And isModalResult AndAlso _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If
                End If

            End With

        End Sub

        ''' <summary>
        ''' Ends the dialog with Cancel and closes it directly, with no prompt even when there are
        ''' unsaved changes.
        ''' </summary>
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields
                _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
                _cfg.DialogForm.Close()
            End With

        End Sub

        ''' <summary>
        ''' Asks for confirmation first. The result is set to OK only when the user answers Yes and
        ''' the binder reports that the delete succeeded. On a No or a failed delete, this method
        ''' neither sets a result nor closes the form.
        ''' </summary>
        Public Sub DeleteButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields

                Dim dr As System.Windows.Forms.DialogResult = RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?")
                If dr = System.Windows.Forms.DialogResult.Yes Then
                    Dim isDeleted As Boolean = _cfg.DataBinder.Delete()
                    If isDeleted Then _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
                End If

            End With

        End Sub

#End Region

    End Class

End Namespace
