' Runs the editor screen for one tax PFIC record. It reacts to field changes, keeps the inputs and
' the Save, Cancel and Delete buttons enabled or denied to match the data, and carries out save,
' cancel and delete. Most change handlers mark _cfg.DataBinder dirty and call
' Main_RefreshControlPermissions, which allows Save only when the data is dirty and Main_IsValid
' passes. The answer combo boxes that gate other inputs also clear those dependents and call
' RefreshState. RefreshState takes a snapshot through GetState, resets every control's state
' permission, denies inputs according to the snapshot, then applies the result. Errors in handlers
' go to _cfg.SetAbortAndClose, and once that flag is set the main form's ScreenCriticalError takes
' over.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main.Screens.Address.Editor
Namespace TaxPFIC.Editor
''' <summary>
''' Keeps no screen data of its own apart from the last state snapshot. Field values, control
''' permissions, the data binder and the dialog form are all reached through the Configuration given
''' to the constructor.
''' </summary>
Public Class BusinessLogic
    ''' <summary>
    ''' Shared by every handler. It is read-only, so one instance serves exactly one screen
    ''' configuration for its whole lifetime.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Assigned only inside RefreshState. It stays Nothing until the first RefreshState call.
    ''' </summary>
    Private _currentState As State
    ''' <summary>
    ''' Returns the snapshot from the last RefreshState without recomputing it, so it can lag behind
    ''' field edits made since that call.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property
    ''' <summary>
    ''' Only stores the configuration. No control is touched here, so the screen must call
    ''' RefreshState and Main_RefreshControlPermissions itself before the permissions mean anything.
    ''' </summary>
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Opens the address editor as a dialog, seeded with the current AddressID, which may be
    ''' Nothing for a record with no address yet. On any result other than Cancel, it adopts the
    ''' address ID the dialog returns, then updates the dependent address text, the dirty flag and
    ''' the button permissions, in that order.
    ''' </summary>
    Public Sub MAIN_EDITADDRESSBUTTON_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            Dim result As ScreenResult = RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(Screens.Address.Editor.Configuration), New Screens.Address.Editor.SpawnParameters() With {.AddressID = _cfg.Fields.AddressID})
            Dim addressFields As Screens.Address.Editor.Fields = DirectCast(result.Fields, Screens.Address.Editor.Fields)
            ' Any result except Cancel counts as accepted, so a dialog closed with OK, or with any
            ' other non-cancel value, writes its AddressID back.
            If result.Result <> DialogResult.Cancel Then
                .AddressID = addressFields.AddressID
                ' Re-reads FullAddressTextBox for the new ID before permissions are refreshed.
                ' Main_IsValid requires that text box, so Save would stay denied if the refresh
                ' ran first.
                _cfg.BusinessLogic.AddressID_TextChanged(sender, e)
                _cfg.DataBinder.IsDirty = True
                _cfg.BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.None)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Keyboard shortcuts for the screen. F7 and F8 call SelectNextControl from the active control
    ''' with False and True respectively. F12 and F11 only highlight Save and Cancel. Alt+S and
    ''' Alt+C actually trigger save or cancel, but only while the button's current permission is
    ''' Allow.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
        Try
            With _cfg
                If e.KeyCode = Keys.F7 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                ElseIf e.KeyCode = Keys.F8 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                ElseIf e.KeyCode = Keys.F12 Then
                    _cfg.Fields.MainSaveButton.Highlight()
                ElseIf e.Alt And (e.KeyCode = Keys.S) Then
                    ' Checks the same permission the button itself shows, so the shortcut cannot
                    ' save while Main_RefreshControlPermissions or RefreshState has denied Save.
                    ' MainSaveButton_Click checks it again on its own.
                    If (_cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow) Then
                        _cfg.Fields.MainSaveButton.Select()
                        ' Passes Nothing for sender and e; MainSaveButton_Click reads neither.
                        _cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                ElseIf e.KeyCode = Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()
                ElseIf e.Alt And (e.KeyCode = Keys.C) Then
                    If (_cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow) Then
                        _cfg.Fields.MainCancelButton.Select()
                        ' CancelButton_Click ignores its arguments, so passing Nothing has the
                        ' same effect as a real click.
                        _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                End If
            End With
        Catch sde As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' Tests the abort flag rather than whether this call threw. A flag already set by an
            ' earlier failure therefore also sends this screen to ScreenCriticalError here.
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Fills FullAddressTextBox from the address data layer for the current AddressID, and clears
    ''' it when there is no ID. It neither marks the data dirty nor refreshes permissions; callers
    ''' such as the edit-address button do that afterwards.
    ''' </summary>
    Public Sub AddressID_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                If .AddressID.HasValue Then
                    ' Fetches the address row by ID and reads only its FULLADDRESS column as a
                    ' string.
                    .FullAddressTextBox.Value = Common.Helpers.RENNONOR.DataLayer.Address.Get(.AddressID).GetSingleValue(Of String)(Common.DAL.Silos.Address.Fields.FULLADDRESS)
                Else
                    .FullAddressTextBox.Value = Nothing
                End If
            End With
        Catch sde As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the two tax-return flags that GetState uses: one locks the TSJ type combo and the
    ''' other locks the whole form. RefreshState is not called here, so the new flags affect control
    ''' permissions only the next time RefreshState runs.
    ''' </summary>
    Public Sub TaxReturnID_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                If .TaxReturnID.HasValue Then
                    ' Each flag is read through its own TaxReturn_Simple.Get call on the same
                    ' TaxReturnID.
                    .InclSpouse_IsNo = Common.Helpers.RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_Simple.Fields.INCLSPOUSE_ISNO)
                Else
                    ' With no tax return both flags become Nothing. GetState compares them through
                    ' ExactMatch(True).
                    .InclSpouse_IsNo = Nothing
                End If
                If .TaxReturnID.HasValue Then
                    .TaxReturnStatusID_IsFinal = Common.Helpers.RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Boolean)(Common.DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL)
                Else
                    .TaxReturnStatusID_IsFinal = Nothing
                End If
            End With
        Catch sde As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Template shared by the plain input handlers below: mark the binder dirty, then recompute
    ''' Save, Cancel and Delete. RefreshState is not called because no other control's permission
    ''' depends on this value.
    ''' </summary>
    Public Sub AccountRefTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                ' Reads the dirty flag just set, so Save can switch to Allow on the first
                ' keystroke once every required field is filled.
                Main_RefreshControlPermissions(UserInteractionType.None)
            End With
        Catch sde As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' The acquired date has no dependents. Its editability is decided in RefreshState by the
    ''' first-year-acquired and QEF answers.
    ''' </summary>
    Public Sub AcquiredDateDatePicker_ValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.None)
            End With
        Catch sde As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Plain handler. The value is cleared whenever AdditionalYNAnswerIDComboBox changes.
    ''' </summary>
    Public Sub AdditionalNoOfUnitsTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.None)
            End With
        Catch sde As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub AdditionalValueTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.None)
            End With
        Catch sde As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Clears AdditionalNoOfUnits, AdditionalValue and AdditionDate. Each pair of opposite HasValue
    ''' checks together clears its field whatever the new selection is, including a blank one.
    ''' RefreshState then denies all three unless the answer's row has ISYES. For example, switching
    ''' to an answer marked yes leaves three empty, editable inputs, while switching to no or blank
    ''' leaves them empty and denied.
    ''' </summary>
    Public Sub AdditionalYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                If Not .AdditionalYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .AdditionalNoOfUnitsTextBox.Value = Nothing
                End If
                If .AdditionalYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .AdditionalNoOfUnitsTextBox.Value = Nothing
                End If
                If Not .AdditionalYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .AdditionalValueTextBox.Value = Nothing
                End If
                If .AdditionalYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .AdditionalValueTextBox.Value = Nothing
                End If
                If Not .AdditionalYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .AdditionDateDatePicker.Value = Nothing
                End If
                If .AdditionalYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .AdditionDateDatePicker.Value = Nothing
                End If
                ' Button modal permissions and control state permissions are separate properties,
                ' so this handler runs both refreshes after clearing the dependents. The clears
                ' come first so that both refreshes see the emptied values.
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.None)
                RefreshState()
            End With
        Catch sde As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub AdditionDateDatePicker_ValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.None)
            End With
        Catch sde As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Country is one of the fields Main_IsValid requires, so clearing it here turns Save to Deny
    ''' on this refresh.
    ''' </summary>
    Public Sub CountryIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.None)
            End With
        Catch sde As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Currency is also required by Main_IsValid.
    ''' </summary>
    Public Sub CurrencyIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.None)
            End With
        Catch sde As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Editable only while the mark-to-market answer is no; otherwise RefreshState denies it.
    ''' </summary>
    Public Sub DistributionAmtTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.None)
            End With
        Catch sde As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub DistributionDateDatePicker_ValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.None)
            End With
        Catch sde As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Plain handler. The end date has no state rule other than the final-return lock.
    ''' </summary>
    Public Sub EndDateDatePicker_ValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.None)
            End With
        Catch sde As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Cleared by both the first-year-acquired and the QEF handlers.
    ''' </summary>
    Public Sub EndOfYearValueTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.None)
            End With
        Catch sde As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Clears eight dependents whatever the new answer is: the acquired date, the additional
    ''' answer, the end-of-year value, the first-year-traded answer, the QEF answer, the sold
    ''' answer, and both start-of-year inputs. For example, choosing no while QEF is blank leads
    ''' RefreshState to deny the acquired date, the additional answer, the end-of-year value, the
    ''' sold answer and the start-of-year inputs. It also denies the traded answer, which needs yes,
    ''' and enables QEF, which needs no.
    ''' </summary>
    Public Sub FirstYearAcquiredYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                If Not .FirstYearAcquiredYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .AcquiredDateDatePicker.Value = Nothing
                End If
                If .FirstYearAcquiredYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .AcquiredDateDatePicker.Value = Nothing
                End If
                If Not .FirstYearAcquiredYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .AdditionalYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If .FirstYearAcquiredYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .AdditionalYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If Not .FirstYearAcquiredYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .EndOfYearValueTextBox.Value = Nothing
                End If
                If .FirstYearAcquiredYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .EndOfYearValueTextBox.Value = Nothing
                End If
                If Not .FirstYearAcquiredYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .FirstYearTradedYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If .FirstYearAcquiredYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .FirstYearTradedYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If Not .FirstYearAcquiredYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .QEFYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If .FirstYearAcquiredYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .QEFYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If Not .FirstYearAcquiredYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .SoldYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If .FirstYearAcquiredYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .SoldYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If Not .FirstYearAcquiredYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .StartOfYearNoOfUnitsTextBox.Value = Nothing
                End If
                If .FirstYearAcquiredYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .StartOfYearNoOfUnitsTextBox.Value = Nothing
                End If
                If Not .FirstYearAcquiredYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .StartOfYearValueTextBox.Value = Nothing
                End If
                If .FirstYearAcquiredYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .StartOfYearValueTextBox.Value = Nothing
                End If
                ' This answer is required by Main_IsValid, so blanking it also denies Save through
                ' this refresh.
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.None)
                RefreshState()
            End With
        Catch sde As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Plain handler. The filing answer is editable only while the first-year-traded answer is yes.
    ''' </summary>
    Public Sub FirstYearFilingYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.None)
            End With
        Catch sde As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the first-year-filing answer on every change. RefreshState then enables it only when
    ''' the traded answer's row has ISYES.
    ''' </summary>
    Public Sub FirstYearTradedYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                If Not .FirstYearTradedYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .FirstYearFilingYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If .FirstYearTradedYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .FirstYearFilingYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.None)
                RefreshState()
            End With
        Catch sde As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Required by Main_IsValid. It has no dependents and no state rule other than the final-return
    ''' lock.
    ''' </summary>
    Public Sub Form8621FiledYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.None)
            End With
        Catch sde As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the six inputs that depend on this answer: the distribution amount and date, the
    ''' three past-distribution amounts, and the unreversed-inclusion answer. RefreshState then
    ''' enables the five distribution inputs only for an answer with ISNO, and the
    ''' unreversed-inclusion answer only for one with ISYES. A blank answer denies all six.
    ''' </summary>
    Public Sub MarkToMarketYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                If Not .MarkToMarketYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .DistributionAmtTextBox.Value = Nothing
                End If
                If .MarkToMarketYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .DistributionAmtTextBox.Value = Nothing
                End If
                If Not .MarkToMarketYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .DistributionDateDatePicker.Value = Nothing
                End If
                If .MarkToMarketYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .DistributionDateDatePicker.Value = Nothing
                End If
                If Not .MarkToMarketYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .PastDistributionYear1AmtTextBox.Value = Nothing
                End If
                If .MarkToMarketYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .PastDistributionYear1AmtTextBox.Value = Nothing
                End If
                If Not .MarkToMarketYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .PastDistributionYear2AmtTextBox.Value = Nothing
                End If
                If .MarkToMarketYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .PastDistributionYear2AmtTextBox.Value = Nothing
                End If
                If Not .MarkToMarketYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .PastDistributionYear3AmtTextBox.Value = Nothing
                End If
                If .MarkToMarketYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .PastDistributionYear3AmtTextBox.Value = Nothing
                End If
                If Not .MarkToMarketYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .UnreversedIinclusionYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If .MarkToMarketYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .UnreversedIinclusionYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.None)
                RefreshState()
            End With
        Catch sde As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' The three past-distribution amounts share the distribution inputs' rule: editable only while
    ''' mark-to-market is no.
    ''' </summary>
    Public Sub PastDistributionYear1AmtTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.None)
            End With
        Catch sde As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub PastDistributionYear2AmtTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.None)
            End With
        Catch sde As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub PastDistributionYear3AmtTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.None)
            End With
        Catch sde As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Description and name are both text values that Main_IsValid requires to be non-Nothing.
    ''' </summary>
    Public Sub PFICDescTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.None)
            End With
        Catch sde As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub PFICNameTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.None)
            End With
        Catch sde As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Editable only while the QEF answer is yes.
    ''' </summary>
    Public Sub QEFForeignPartnershipYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.None)
            End With
        Catch sde As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Clears eight dependents on every change: the acquired date, the additional answer, the
    ''' end-of-year value, the mark-to-market answer, the QEF foreign partnership answer, the sold
    ''' answer, and both start-of-year inputs. For example, with the first-year-acquired answer no
    ''' and QEF now no, RefreshState enables mark-to-market and the first-year inputs. It denies the
    ''' foreign partnership answer because that needs QEF yes.
    ''' </summary>
    Public Sub QEFYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                If Not .QEFYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .AcquiredDateDatePicker.Value = Nothing
                End If
                If .QEFYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .AcquiredDateDatePicker.Value = Nothing
                End If
                If Not .QEFYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .AdditionalYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If .QEFYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .AdditionalYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If Not .QEFYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .EndOfYearValueTextBox.Value = Nothing
                End If
                If .QEFYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .EndOfYearValueTextBox.Value = Nothing
                End If
                If Not .QEFYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .MarkToMarketYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If .QEFYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .MarkToMarketYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If Not .QEFYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .QEFForeignPartnershipYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If .QEFYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .QEFForeignPartnershipYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If Not .QEFYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .SoldYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If .QEFYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .SoldYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If Not .QEFYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .StartOfYearNoOfUnitsTextBox.Value = Nothing
                End If
                If .QEFYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .StartOfYearNoOfUnitsTextBox.Value = Nothing
                End If
                If Not .QEFYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .StartOfYearValueTextBox.Value = Nothing
                End If
                If .QEFYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .StartOfYearValueTextBox.Value = Nothing
                End If
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.None)
                RefreshState()
            End With
        Catch sde As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Editable only while the sold answer is yes.
    ''' </summary>
    Public Sub SaleInCapitalGainYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.None)
            End With
        Catch sde As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the capital-gain answer on every change. RefreshState re-enables it only when the
    ''' sold answer's row has ISYES.
    ''' </summary>
    Public Sub SoldYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                If Not .SoldYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .SaleInCapitalGainYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                If .SoldYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .SaleInCapitalGainYNAnswerIDComboBox.SelectedValue = Nothing
                End If
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.None)
                RefreshState()
            End With
        Catch sde As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub StartDateDatePicker_ValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.None)
            End With
        Catch sde As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub StartOfYearNoOfUnitsTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.None)
            End With
        Catch sde As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub StartOfYearValueTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.None)
            End With
        Catch sde As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Required by Main_IsValid, yet denied whenever the tax return's InclSpouse_IsNo flag is set.
    ''' </summary>
    Public Sub TSJTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.None)
            End With
        Catch sde As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Editable only while the mark-to-market answer is yes.
    ''' </summary>
    Public Sub UnreversedIinclusionYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.None)
            End With
        Catch sde As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the modal layer of the three main buttons. Save is allowed only when the data is dirty
    ''' and Main_IsValid passes. Cancel is always allowed. Delete is allowed only when a TaxPFICID
    ''' exists. For example, a new record that is dirty and has every required field filled gets
    ''' Save Allow and Delete Deny, while a clean existing record gets Save Deny and Delete Allow.
    ''' RefreshState's state layer can still deny Save and Delete on top of this.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
        With _cfg.Fields
            Dim currentIsDirty As Boolean = _cfg.DataBinder.IsDirty
            Dim currentIsValid As Boolean = True
            Static previousIsDirty As Boolean
            If Not Main_IsValid() Then
                currentIsValid = False
            End If
            If currentIsDirty <> previousIsDirty Then
                previousIsDirty = currentIsDirty
            End If
            ' One failing condition is enough to deny: a valid but unchanged record cannot be
            ' saved, and neither can a changed record that is invalid.
            If Not (currentIsDirty AndAlso currentIsValid) Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
            End If
            ' A clean screen gets the button's default caption back. A dirty one shows "&Cancel",
            ' whose ampersand marks C, matching the Alt+C shortcut in KeyDown.
            If Not currentIsDirty Then
                .MainCancelButton.ResetCaption()
            Else
                .MainCancelButton.Caption = "&Cancel"
            End If
            ' Never denied here, so the user can always leave the dialog.
            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
            If .TaxPFICID.HasValue Then
                .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
            Else
                .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
            End If
        End With
    End Sub

    ''' <summary>
    ''' Returns False at the first missing required value, so the order of checks changes nothing
    ''' except how many are evaluated. FullAddressTextBox is filled by AddressID_TextChanged, so an
    ''' address whose full-address column is empty fails validation even though AddressID is set.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
        With _cfg.Fields
            If Not .AddressID.HasValue Then
                Return False
            End If
            If Not .TaxReturnID.HasValue Then
                Return False
            End If
            If Nothing Is .AccountRefTextBox.Value Then
                Return False
            End If
            If Not .CountryIDComboBox.SelectedValue.HasValue Then
                Return False
            End If
            If Not .CurrencyIDComboBox.SelectedValue.HasValue Then
                Return False
            End If
            If Not .FirstYearAcquiredYNAnswerIDComboBox.SelectedValue.HasValue Then
                Return False
            End If
            If Not .Form8621FiledYNAnswerIDComboBox.SelectedValue.HasValue Then
                Return False
            End If
            If Nothing Is .PFICDescTextBox.Value Then
                Return False
            End If
            If Nothing Is .PFICNameTextBox.Value Then
                Return False
            End If
            If Not .TSJTypeIDComboBox.SelectedValue.HasValue Then
                Return False
            End If
            If Nothing Is .FullAddressTextBox.Value Then
                Return False
            End If
        End With
        Return True
    End Function

    ''' <summary>
    ''' Builds the State snapshot from sixteen positional Boolean arguments, so their order must
    ''' match the State constructor. Each "not yes" or "not no" argument uses OrElse, so
    ''' SelectedDataRow is read only when a value is selected, and a blank combo counts as both not
    ''' yes and not no. For example, a blank mark-to-market answer makes both of its arguments True,
    ''' which denies all six of its dependents in RefreshState.
    ''' </summary>
    Protected Function GetState() As State
        With _cfg.Fields
            Return New State(Not .TaxPFICID.HasValue, Not .AdditionalYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not .AdditionalYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(Common.DAL.Silos.YNAnswer.Fields.ISYES).ExactMatch(True), .TaxPFICID.HasValue, .FirstYearAcquiredYNAnswerIDComboBox.SelectedValue.HasValue AndAlso .FirstYearAcquiredYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(Common.DAL.Silos.YNAnswer.Fields.ISNO).ExactMatch(True) AndAlso Not .QEFYNAnswerIDComboBox.SelectedValue.HasValue, .FirstYearAcquiredYNAnswerIDComboBox.SelectedValue.HasValue AndAlso .FirstYearAcquiredYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(Common.DAL.Silos.YNAnswer.Fields.ISNO).ExactMatch(True) AndAlso (.QEFYNAnswerIDComboBox.SelectedValue.HasValue AndAlso .QEFYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(Common.DAL.Silos.YNAnswer.Fields.ISYES).ExactMatch(True)), Not .FirstYearAcquiredYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not .FirstYearAcquiredYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(Common.DAL.Silos.YNAnswer.Fields.ISNO).ExactMatch(True), Not .FirstYearAcquiredYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not .FirstYearAcquiredYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(Common.DAL.Silos.YNAnswer.Fields.ISYES).ExactMatch(True), Not .FirstYearTradedYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not .FirstYearTradedYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(Common.DAL.Silos.YNAnswer.Fields.ISYES).ExactMatch(True), Not .FirstYearAcquiredYNAnswerIDComboBox.SelectedValue.HasValue, .InclSpouse_IsNo.ExactMatch(True), Not .MarkToMarketYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not .MarkToMarketYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(Common.DAL.Silos.YNAnswer.Fields.ISNO).ExactMatch(True), Not .MarkToMarketYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not .MarkToMarketYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(Common.DAL.Silos.YNAnswer.Fields.ISYES).ExactMatch(True), Not .QEFYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not .QEFYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(Common.DAL.Silos.YNAnswer.Fields.ISNO).ExactMatch(True), Not .QEFYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not .QEFYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(Common.DAL.Silos.YNAnswer.Fields.ISYES).ExactMatch(True), Not .SoldYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not .SoldYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(Common.DAL.Silos.YNAnswer.Fields.ISYES).ExactMatch(True), .TaxReturnStatusID_IsFinal.ExactMatch(True))
        End With
    End Function

    ''' <summary>
    ''' Recomputes the state layer of every input plus Save and Delete in three passes: reset all,
    ''' deny by rule, apply all. MainCancelButton is never reset, denied or applied here.
    ''' </summary>
    Public Sub RefreshState()
        Try
            With _cfg.Fields
                _currentState = GetState()

                ' Always ResetState first, for all controls
                .MainSaveButton.ControlPermissions.ResetState
                .MainDeleteButton.ControlPermissions.ResetState
                .AccountRefTextBox.ControlPermissions.ResetState
                .AcquiredDateDatePicker.ControlPermissions.ResetState
                .AdditionalNoOfUnitsTextBox.ControlPermissions.ResetState
                .AdditionalValueTextBox.ControlPermissions.ResetState
                .AdditionalYNAnswerIDComboBox.ControlPermissions.ResetState
                .AdditionDateDatePicker.ControlPermissions.ResetState
                .CountryIDComboBox.ControlPermissions.ResetState
                .CurrencyIDComboBox.ControlPermissions.ResetState
                .DistributionAmtTextBox.ControlPermissions.ResetState
                .DistributionDateDatePicker.ControlPermissions.ResetState
                .EndDateDatePicker.ControlPermissions.ResetState
                .EndOfYearValueTextBox.ControlPermissions.ResetState
                .FirstYearAcquiredYNAnswerIDComboBox.ControlPermissions.ResetState
                .FirstYearFilingYNAnswerIDComboBox.ControlPermissions.ResetState
                .FirstYearTradedYNAnswerIDComboBox.ControlPermissions.ResetState
                .Form8621FiledYNAnswerIDComboBox.ControlPermissions.ResetState
                .MarkToMarketYNAnswerIDComboBox.ControlPermissions.ResetState
                .PastDistributionYear1AmtTextBox.ControlPermissions.ResetState
                .PastDistributionYear2AmtTextBox.ControlPermissions.ResetState
                .PastDistributionYear3AmtTextBox.ControlPermissions.ResetState
                .PFICDescTextBox.ControlPermissions.ResetState
                .PFICNameTextBox.ControlPermissions.ResetState
                .QEFForeignPartnershipYNAnswerIDComboBox.ControlPermissions.ResetState
                .QEFYNAnswerIDComboBox.ControlPermissions.ResetState
                .SaleInCapitalGainYNAnswerIDComboBox.ControlPermissions.ResetState
                .SoldYNAnswerIDComboBox.ControlPermissions.ResetState
                .StartDateDatePicker.ControlPermissions.ResetState
                .StartOfYearNoOfUnitsTextBox.ControlPermissions.ResetState
                .StartOfYearValueTextBox.ControlPermissions.ResetState
                .TSJTypeIDComboBox.ControlPermissions.ResetState
                .UnreversedIinclusionYNAnswerIDComboBox.ControlPermissions.ResetState

                ' State permissions
                If _currentState.TaxReturnStatusID_IsFinal Then
                    .AccountRefTextBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                ' The same three conditions guard the acquired date, the additional answer, the
                ' end-of-year value, the sold answer and both start-of-year inputs. Together they
                ' leave those inputs editable only when the first-year-acquired answer is yes, or
                ' when it is no and QEF is answered no.
                If _currentState.FirstYearAcquiredYNAnswerID_IsNo_And_HasNoQEFYNAnswerID Then
                    .AcquiredDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.FirstYearAcquiredYNAnswerID_IsNo_And_QEFYNAnswerID_IsYes Then
                    .AcquiredDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.HasNoFirstYearAcquiredYNAnswerID Then
                    .AcquiredDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.TaxReturnStatusID_IsFinal Then
                    .AcquiredDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                ' The additional units, value and date open only when the additional answer's row
                ' has ISYES; a blank answer counts as not yes.
                If _currentState.AdditionalYNAnswerID_IsNotYes Then
                    .AdditionalNoOfUnitsTextBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.TaxReturnStatusID_IsFinal Then
                    .AdditionalNoOfUnitsTextBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.AdditionalYNAnswerID_IsNotYes Then
                    .AdditionalValueTextBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.TaxReturnStatusID_IsFinal Then
                    .AdditionalValueTextBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.FirstYearAcquiredYNAnswerID_IsNo_And_HasNoQEFYNAnswerID Then
                    .AdditionalYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.FirstYearAcquiredYNAnswerID_IsNo_And_QEFYNAnswerID_IsYes Then
                    .AdditionalYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.HasNoFirstYearAcquiredYNAnswerID Then
                    .AdditionalYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.TaxReturnStatusID_IsFinal Then
                    .AdditionalYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.AdditionalYNAnswerID_IsNotYes Then
                    .AdditionDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.TaxReturnStatusID_IsFinal Then
                    .AdditionDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.TaxReturnStatusID_IsFinal Then
                    .CountryIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.TaxReturnStatusID_IsFinal Then
                    .CurrencyIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                ' The distribution amount, the distribution date and the three past-distribution
                ' amounts open only for a mark-to-market answer of no.
                If _currentState.MarkToMarketYNAnswerID_IsNotNo Then
                    .DistributionAmtTextBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.TaxReturnStatusID_IsFinal Then
                    .DistributionAmtTextBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.MarkToMarketYNAnswerID_IsNotNo Then
                    .DistributionDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.TaxReturnStatusID_IsFinal Then
                    .DistributionDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.TaxReturnStatusID_IsFinal Then
                    .EndDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.FirstYearAcquiredYNAnswerID_IsNo_And_HasNoQEFYNAnswerID Then
                    .EndOfYearValueTextBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.FirstYearAcquiredYNAnswerID_IsNo_And_QEFYNAnswerID_IsYes Then
                    .EndOfYearValueTextBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.HasNoFirstYearAcquiredYNAnswerID Then
                    .EndOfYearValueTextBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.TaxReturnStatusID_IsFinal Then
                    .EndOfYearValueTextBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.TaxReturnStatusID_IsFinal Then
                    .FirstYearAcquiredYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                ' Chain of single-answer gates: filing needs traded yes, traded needs acquired
                ' yes, mark-to-market needs QEF no, foreign partnership needs QEF yes, QEF needs
                ' acquired no, capital gain needs sold yes.
                If _currentState.FirstYearTradedYNAnswerID_IsNotYes Then
                    .FirstYearFilingYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.TaxReturnStatusID_IsFinal Then
                    .FirstYearFilingYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.FirstYearAcquiredYNAnswerID_IsNotYes Then
                    .FirstYearTradedYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.TaxReturnStatusID_IsFinal Then
                    .FirstYearTradedYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.TaxReturnStatusID_IsFinal Then
                    .Form8621FiledYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.QEFYNAnswerID_IsNotNo Then
                    .MarkToMarketYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.TaxReturnStatusID_IsFinal Then
                    .MarkToMarketYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.MarkToMarketYNAnswerID_IsNotNo Then
                    .PastDistributionYear1AmtTextBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.TaxReturnStatusID_IsFinal Then
                    .PastDistributionYear1AmtTextBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.MarkToMarketYNAnswerID_IsNotNo Then
                    .PastDistributionYear2AmtTextBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.TaxReturnStatusID_IsFinal Then
                    .PastDistributionYear2AmtTextBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.MarkToMarketYNAnswerID_IsNotNo Then
                    .PastDistributionYear3AmtTextBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.TaxReturnStatusID_IsFinal Then
                    .PastDistributionYear3AmtTextBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.TaxReturnStatusID_IsFinal Then
                    .PFICDescTextBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.TaxReturnStatusID_IsFinal Then
                    .PFICNameTextBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.QEFYNAnswerID_IsNotYes Then
                    .QEFForeignPartnershipYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.TaxReturnStatusID_IsFinal Then
                    .QEFForeignPartnershipYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.FirstYearAcquiredYNAnswerID_IsNotNo Then
                    .QEFYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.TaxReturnStatusID_IsFinal Then
                    .QEFYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.SoldYNAnswerID_IsNotYes Then
                    .SaleInCapitalGainYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.TaxReturnStatusID_IsFinal Then
                    .SaleInCapitalGainYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.FirstYearAcquiredYNAnswerID_IsNo_And_HasNoQEFYNAnswerID Then
                    .SoldYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.FirstYearAcquiredYNAnswerID_IsNo_And_QEFYNAnswerID_IsYes Then
                    .SoldYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.HasNoFirstYearAcquiredYNAnswerID Then
                    .SoldYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.TaxReturnStatusID_IsFinal Then
                    .SoldYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.TaxReturnStatusID_IsFinal Then
                    .StartDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.FirstYearAcquiredYNAnswerID_IsNo_And_HasNoQEFYNAnswerID Then
                    .StartOfYearNoOfUnitsTextBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.FirstYearAcquiredYNAnswerID_IsNo_And_QEFYNAnswerID_IsYes Then
                    .StartOfYearNoOfUnitsTextBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.HasNoFirstYearAcquiredYNAnswerID Then
                    .StartOfYearNoOfUnitsTextBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.TaxReturnStatusID_IsFinal Then
                    .StartOfYearNoOfUnitsTextBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.FirstYearAcquiredYNAnswerID_IsNo_And_HasNoQEFYNAnswerID Then
                    .StartOfYearValueTextBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.FirstYearAcquiredYNAnswerID_IsNo_And_QEFYNAnswerID_IsYes Then
                    .StartOfYearValueTextBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.HasNoFirstYearAcquiredYNAnswerID Then
                    .StartOfYearValueTextBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.TaxReturnStatusID_IsFinal Then
                    .StartOfYearValueTextBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                ' Uses the flag loaded by TaxReturnID_TextChanged, so it reflects the tax return
                ' as of the last ID change, not a fresh read.
                If _currentState.InclSpouse_IsNo Then
                    .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.TaxReturnStatusID_IsFinal Then
                    .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.MarkToMarketYNAnswerID_IsNotYes Then
                    .UnreversedIinclusionYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                If _currentState.TaxReturnStatusID_IsFinal Then
                    .UnreversedIinclusionYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If
                ' Independent of the modal permission set in Main_RefreshControlPermissions, so a
                ' final return keeps Save and Delete denied even when the record is dirty and
                ' valid.
                If _currentState.TaxReturnStatusID_IsFinal Then
                    .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.Deny
                    .MainDeleteButton.ControlPermissions.StatePermissionType = PermissionType.Deny
                End If

                ' Apply state permissions for all controls
                .AccountRefTextBox.ControlPermissions.ApplyPermissionType
                .AcquiredDateDatePicker.ControlPermissions.ApplyPermissionType
                .AdditionalNoOfUnitsTextBox.ControlPermissions.ApplyPermissionType
                .AdditionalValueTextBox.ControlPermissions.ApplyPermissionType
                .AdditionalYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType
                .AdditionDateDatePicker.ControlPermissions.ApplyPermissionType
                .CountryIDComboBox.ControlPermissions.ApplyPermissionType
                .CurrencyIDComboBox.ControlPermissions.ApplyPermissionType
                .DistributionAmtTextBox.ControlPermissions.ApplyPermissionType
                .DistributionDateDatePicker.ControlPermissions.ApplyPermissionType
                .EndDateDatePicker.ControlPermissions.ApplyPermissionType
                .EndOfYearValueTextBox.ControlPermissions.ApplyPermissionType
                .FirstYearAcquiredYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType
                .FirstYearFilingYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType
                .FirstYearTradedYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType
                .Form8621FiledYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType
                .MarkToMarketYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType
                .PastDistributionYear1AmtTextBox.ControlPermissions.ApplyPermissionType
                .PastDistributionYear2AmtTextBox.ControlPermissions.ApplyPermissionType
                .PastDistributionYear3AmtTextBox.ControlPermissions.ApplyPermissionType
                .PFICDescTextBox.ControlPermissions.ApplyPermissionType
                .PFICNameTextBox.ControlPermissions.ApplyPermissionType
                .QEFForeignPartnershipYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType
                .QEFYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType
                .SaleInCapitalGainYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType
                .SoldYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType
                .StartDateDatePicker.ControlPermissions.ApplyPermissionType
                .StartOfYearNoOfUnitsTextBox.ControlPermissions.ApplyPermissionType
                .StartOfYearValueTextBox.ControlPermissions.ApplyPermissionType
                .TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType
                .UnreversedIinclusionYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType
                .MainSaveButton.ControlPermissions.ApplyPermissionType
                .MainDeleteButton.ControlPermissions.ApplyPermissionType
            End With
        Catch sde As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Saves only when Save is allowed and Main_PreSave returns True, then decides what happens to
    ''' the screen and recalculates totals. After a successful save: with IsCloseOnSave the dialog
    ''' result becomes OK and totals run; with neither close nor reset the screen reloads the saved
    ''' record and then totals run; with IsResetOnSave totals run first and the screen then
    ''' reinitialises.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
        Dim calcTotals As Boolean = True
        Dim needsRefreshAfterCalcTotals As Boolean = False
        With _cfg.Fields
            ' AndAlso keeps Main_PreSave from running while Save is denied, and the following
            ' lines keep Main_Save from running unless Main_PreSave succeeded.
            If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow AndAlso _cfg.DataBinder.Main_PreSave Then
                Dim result As Boolean = _cfg.DataBinder.Main_Save
                If result Then
                    needsRefreshAfterCalcTotals = True
                End If
                If result And calcTotals Then
                    If _cfg.IsCloseOnSave Then
                        _cfg.DialogForm.DialogResult = DialogResult.OK
                    ElseIf Not _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        ' Copying the current ID into the spawn parameters makes the refresh
                        ' reopen this record, so one that had no ID before the save reopens under
                        ' the ID now held in TaxPFICID.
                        _cfg.SpawnParameters.TaxPFICID = .TaxPFICID
                        _cfg.Refresh()
                    End If
                End If
                ' Runs only after a successful save. The Boolean CalcTotals returns is not used
                ' here, so a failure shows only through its message box.
                If needsRefreshAfterCalcTotals Then
                    _cfg.BusinessLogic.CalcTotals()
                End If
                ' The reset path refreshes after CalcTotals, so totals are calculated for the
                ' record just saved before the fields are reinitialised.
                If result And calcTotals AndAlso _cfg.IsResetOnSave Then
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Closes with a Cancel result without checking whether the data is dirty, so unsaved edits are
    ''' dropped. The address dialog opened from this screen relies on the same Cancel result to
    ''' discard its own changes.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
            _cfg.DialogForm.Close()
        End With
    End Sub

    ''' <summary>
    ''' Asks for confirmation first. Only a Yes answer followed by a DataBinder.Delete that returns
    ''' True sets the dialog result to OK; a No answer or a failed delete leaves the dialog open.
    ''' </summary>
    Public Sub DeleteButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?") = DialogResult.Yes Then
                If _cfg.DataBinder.Delete Then
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Runs the TaxPFIC_CalcTotals data-layer procedure for the current TaxPFICID, passing Nothing
    ''' for its other two arguments. It returns True on success. On failure the user always sees the
    ''' procedure's message, and the failure is logged only when it is not a validation failure.
    ''' </summary>
    Friend Function CalcTotals() As Boolean
        With _cfg.Fields
            Dim result As ProcResult
            Dim success As Boolean = True

            result = Common.Helpers.RENNONOR.DataLayer.TaxPFIC_CalcTotals.Execute(.TaxPFICID, Nothing, Nothing)
            If Not result.Success Then
                success = False
                ' Validation failures are shown to the user but not logged; all other failures are
                ' both logged and shown.
                If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                MessageBoxHelper.ShowOK(result.UserErrorMessage)
            End If
            Return success
        End With
    End Function
End Class
End Namespace
