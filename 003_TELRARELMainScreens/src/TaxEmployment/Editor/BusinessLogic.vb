' Drives a tax-employment editor screen. It reacts to keyboard shortcuts and field changes,
' reloads dependent lookup lists, tracks whether the record is dirty and valid, and runs save,
' cancel and delete. Everything is reached through the Configuration given to the constructor,
' which supplies the fields, the data binder and the dialog form. Choosing a tax return cascades:
' the employer list, the return's type and its final flag are reloaded, and the new type then
' reloads the income type and tax period lists. Edits mark the binder dirty and call
' Main_RefreshControlPermissions, which uses Main_IsValid to decide the buttons, while
' RefreshState recomputes a State and applies read-only rules to each control.
Imports System.Windows.Forms
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Base.Configuration
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls

Namespace TaxEmployment.Editor

#Region "Class Declaration"
    ''' <summary>
    ''' Keeps little state of its own. Handlers read and write screen values through _cfg.Fields and
    ''' _cfg.DataBinder, and each event handler sends failures to _cfg.SetAbortAndClose.
    ''' </summary>
    Public Class BusinessLogic

        ''' <summary>
        ''' Shared by every member. It is set once in the constructor and, being ReadOnly, is never
        ''' replaced, so all handlers work on the same screen.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region "Constructors"
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub
#End Region

#Region "Initialisation"
#End Region

#Region "State"
        Private _currentState As State
        ''' <summary>
        ''' Returns the State cached by the last RefreshState call. It is not recomputed on read, so
        ''' it can lag behind field changes until RefreshState runs again.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

#End Region

#Region "Main Screen Event Handlers"
        ''' <summary>
        ''' Maps function keys and Alt shortcuts to navigation and to the save and cancel actions.
        ''' F7 and F8 only move focus, and F12 and F11 only highlight the buttons. Alt+S and Alt+C
        ''' actually run the save or cancel handler, and only when the button's
        ''' CurrentPermissionType is Enabled. Exceptions from those handlers, which have no Try of
        ''' their own, are caught here.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)
            Try
                With _cfg
                    If e.KeyCode = Keys.F7 Then
                        'BACKWARD
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = Keys.F8 Then
                        'FORWARD
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    ElseIf e.KeyCode = Keys.F12 Then
                        .Fields.MainSaveButton.Highlight() 'SAVE
                    ElseIf e.Alt And e.KeyCode = Keys.S Then
                        'SAVE
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                            ' Focus moves to the button before the click handler runs.
                            ' MainSaveButton_Click repeats the permission check itself, so it is
                            ' also gated when called from elsewhere.
                            .Fields.MainSaveButton.Select()
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.KeyCode = Keys.F11 Then
                        .Fields.MainCancelButton.Highlight() 'CANCEL
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        'CANCEL
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                            .Fields.MainCancelButton.Select()
                            ' Runs CancelButton_Click, which closes the dialog with a Cancel
                            ' result without checking whether the record is dirty.
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If

                End With
            Catch ex As ScreenDataException
                ' A ScreenDataException passes on its parameter text and user-facing text, while
                ' any other exception is reported with the exception alone. Every event handler in
                ' this class uses this same pattern.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' This check runs in Finally, so the critical-error screen is shown whenever the
                ' abort flag is set, including when it was already set before this handler ran.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Reacts to a new tax return. It clears the employer choice, reloads the employer list for
        ''' that return, reads the return's final flag and return type, then cascades into
        ''' TaxReturnTypeID_TextChanged. With no return, the employer combo is made read-only
        ''' through its dependency permission, the final flag becomes False and the type Nothing.
        ''' </summary>
        Public Sub TaxReturnID_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Cleared first so an employer picked for the previous return does not stay
                    ' selected after the list is rebuilt.
                    .TaxEmployerIDComboBox.SelectedValue = Nothing
                    If .TaxReturnID IsNot Nothing Then
                        .TaxEmployerIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

                        'LOOKUPS
                        SCREENDATA.TaxEmployerIDComboBox_CACHEITEM = RENNONOR.DataLayer.TaxEmployer_SimpleList.Get(Nothing, .TaxReturnID)
                        ' A failed lookup becomes a ScreenDataException, which the Catch below
                        ' turns into an abort-and-close.
                        If SCREENDATA.TaxEmployerIDComboBox_CACHEITEM.Success = False Then
                            Throw New ScreenDataException(SCREENDATA.TaxEmployerIDComboBox_CACHEITEM)
                        End If
                        ' WFSV.IsSuppressEvents is set True only for the length of the Initialize
                        ' call. Every lookup load in this class uses the same bracketing.
                        WFSV.IsSuppressEvents = True
                        .TaxEmployerIDComboBox.Initialize(SCREENDATA.TaxEmployerIDComboBox_CACHEITEM.Data, DAL.Silos.TaxEmployer_SimpleList.Fields.TAXEMPLOYERID, DAL.Silos.TaxEmployer_SimpleList.Fields.EMPLOYERNAME)
                        WFSV.IsSuppressEvents = False

                        ' Auto-selects only when exactly one employer comes back. For example, a
                        ' return with a single employer gets it selected, while zero rows, or two
                        ' or more, leave the combo empty for the user.
                        If .TaxEmployerIDComboBox.Data.Rows.Count = 1 Then .TaxEmployerIDComboBox.SelectFirstItem()

                    Else
                        .TaxEmployerIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                    End If

                    'TAXRETURNSTATUSID_ISFINAL
                    If .TaxReturnID IsNot Nothing Then .TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL) Else .TaxReturnStatusID_IsFinal = False
                    'TAXRETURNTYPEID
                    If .TaxReturnID IsNot Nothing Then .TaxReturnTypeID = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNTYPEID) Else .TaxReturnTypeID = Nothing


                    ' The two lookups above each fetch the return separately. The return type
                    ' handler is then called directly so its lists are rebuilt from the type just
                    ' assigned.
                    TaxReturnTypeID_TextChanged(sender, e)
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
        ''' An edit to the income amount marks the record dirty and re-evaluates the buttons.
        ''' Example: with every other required field filled, typing an amount gives dirty True and
        ''' Main_IsValid True, so save becomes Enabled. Clearing the amount makes Main_IsValid
        ''' return False, and save becomes HiddenOrBlanked.
        ''' </summary>
        Public Sub IncomeAmtTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(Nothing)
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
        ''' Same dirty-and-refresh pattern. The name counts toward validity only when IsOther is
        ''' True.
        ''' </summary>
        Public Sub OtherIncomeTypeNameTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(Nothing)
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
        ''' Same dirty-and-refresh pattern. Main_IsValid does not check the tax amount, so leaving
        ''' it empty does not block saving.
        ''' </summary>
        Public Sub TaxAmtTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(Nothing)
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
        ''' Rebuilds the income type and tax period lists for the current return type. Both
        ''' selections are cleared first. With a type, each combo is enabled and reloaded; without
        ''' one, each is made read-only through its dependency permission. Income type is then set
        ''' to its first item, whereas tax period is left empty for the user.
        ''' </summary>
        Public Sub TaxReturnTypeID_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    'INCOMETYPEIDCOMBOBOX
                    .IncomeTypeIDComboBox.SelectedValue = Nothing
                    If .TaxReturnTypeID IsNot Nothing Then
                        .IncomeTypeIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                        'LOOKUPS
                        SCREENDATA.IncomeTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.TaxReturnTypeIncomeType.Get(True, .TaxReturnTypeID)
                        ' A failed lookup throws here, before the tax period combo is touched, and
                        ' the Catch below aborts the screen.
                        If SCREENDATA.IncomeTypeIDComboBox_CACHEITEM.Success = False Then
                            Throw New ScreenDataException(SCREENDATA.IncomeTypeIDComboBox_CACHEITEM)
                        End If
                        WFSV.IsSuppressEvents = True
                        .IncomeTypeIDComboBox.Initialize(SCREENDATA.IncomeTypeIDComboBox_CACHEITEM.Data, DAL.Silos.TaxReturnTypeIncomeType.Fields.INCOMETYPEID, DAL.Silos.TaxReturnTypeIncomeType.Fields.INCOMETYPENAME)
                        WFSV.IsSuppressEvents = False

                        ' Selected however many rows came back, unlike the employer list, which
                        ' auto-selects only a single row.
                        .IncomeTypeIDComboBox.SelectFirstItem()
                    Else
                        .IncomeTypeIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                    End If

                    'TAXPERIODIDCOMBOBOX
                    .TaxPeriodIDComboBox.SelectedValue = Nothing
                    If .TaxReturnTypeID IsNot Nothing Then
                        .TaxPeriodIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                        'LOOKUPS
                        SCREENDATA.TaxPeriodIDComboBox_CACHEITEM = RENNONOR.DataLayer.TaxReturnTypeTaxPeriod.Get(True, .TaxReturnTypeID)
                        If SCREENDATA.TaxPeriodIDComboBox_CACHEITEM.Success = False Then
                            Throw New ScreenDataException(SCREENDATA.TaxPeriodIDComboBox_CACHEITEM)
                        End If
                        WFSV.IsSuppressEvents = True
                        .TaxPeriodIDComboBox.Initialize(SCREENDATA.TaxPeriodIDComboBox_CACHEITEM.Data, DAL.Silos.TaxReturnTypeTaxPeriod.Fields.TAXPERIODID, DAL.Silos.TaxReturnTypeTaxPeriod.Fields.TAXPERIODNAME)
                        WFSV.IsSuppressEvents = False

                    Else
                        .TaxPeriodIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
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
        ''' Fills the currency with the chosen employer's DEFAULTCURRENCYID, or clears it when no
        ''' employer is selected, then marks the record dirty and refreshes the buttons. A later
        ''' employer change overwrites any currency picked by hand.
        ''' </summary>
        Public Sub TaxEmployerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If .TaxEmployerIDComboBox.SelectedValue IsNot Nothing Then
                        ' The currency is assigned before IsDirty and the permission refresh, so
                        ' Main_IsValid sees the new currency when it validates.
                        .CurrencyIDComboBox.SelectedValue = RENNONOR.DataLayer.TaxEmployer_SimpleList.Get(.TaxEmployerIDComboBox.SelectedValue).GetSingleValue(Of Integer?)(DAL.Silos.TaxEmployer_SimpleList.Fields.DEFAULTCURRENCYID)
                    Else
                        .CurrencyIDComboBox.SelectedValue = Nothing
                    End If
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(Nothing)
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
        ''' Same dirty-and-refresh pattern as the other field handlers.
        ''' </summary>
        Public Sub CurrencyIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(Nothing)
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
        ''' Derives IsOther from the chosen income type's ISOTHER column and updates the other-name
        ''' label and value. It then refreshes both the buttons and the state-driven permissions.
        ''' IsOther must be set before RefreshState, because GetState reads it. Example: a type with
        ''' ISOTHER True gives IsOther True and a starred label, and Main_IsValid then requires an
        ''' other-income name.
        ''' </summary>
        Public Sub IncomeTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If .IncomeTypeIDComboBox.SelectedValue IsNot Nothing Then
                        .IsOther = RENNONOR.DataLayer.IncomeType.Get(.IncomeTypeIDComboBox.SelectedValue).GetSingleValue(Of Boolean)(DAL.Silos.IncomeType.Fields.ISOTHER)
                    Else
                        .IsOther = False
                    End If
                    ' Runs before validation, so Main_IsValid sees the other-name value after it
                    ' may have been cleared.
                    IsOther_TextChanged(sender, e)
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(Nothing)

                    ' Recomputes State so the read-only rule for the other-name box follows the
                    ' new IsOther value.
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

        Public Sub TaxPeriodIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(Nothing)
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
        ''' Keeps the other-income name in line with IsOther. The asterisk in the label marks the
        ''' field as required, matching the IsOther check in Main_IsValid, and when IsOther is False
        ''' any typed name is discarded.
        ''' </summary>
        Public Sub IsOther_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    'OTHERINCOMETYPENAME
                    If .IsOther = True Then
                        .OtherIncomeTypeNameTextBox_Label.Caption = "Other Income Type: *"
                    Else
                        .OtherIncomeTypeNameTextBox_Label.Caption = "Other Income Type: "
                    End If

                    'OTHERINCOMETYPENAME
                    If .IsOther = False Then
                        .OtherIncomeTypeNameTextBox.Value = Nothing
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
        ''' Holds the dirty value seen on the previous permission refresh. A Boolean set to Nothing
        ''' starts as False.
        ''' </summary>
        Private _isDirtyExisting As Boolean = Nothing
        ''' <summary>
        ''' Recomputes the save, cancel and delete buttons, writing only their modal permission
        ''' layer. It works from the binder's dirty flag, from Main_IsValid and from whether a saved
        ''' record exists. Example: an untouched new record gives save HiddenOrBlanked, cancel with
        ''' its reset caption and delete HiddenOrBlanked. After a valid edit, save becomes Enabled
        ''' and cancel reads &amp;Cancel.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
            With _cfg.Fields

                'DATACHECK/CACHE
                Dim _isDirty As Boolean = _cfg.DataBinder.IsDirty
                Dim _isValid As Boolean = True
                If Main_IsValid() = False Then _isValid = False

                If _isDirty <> _isDirtyExisting Then _isDirtyExisting = _isDirty


                'MAINSAVEBUTTON
                If (_isDirty = True) AndAlso (_isValid <> False) Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.HiddenOrBlanked
                End If
                'MAINCANCELBUTTON
                If _isDirty = False Then
                    .MainCancelButton.ResetCaption()
                Else
                    ' The ampersand makes C the caption's access key in WinForms, which matches
                    ' the Alt+C handling in KeyDown.
                    .MainCancelButton.Caption = "&Cancel"
                End If
                ' Cancel is always enabled at the modal level, whether the record is clean or
                ' dirty.
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                'MAINDELETEBUTTON
                If .TaxEmploymentID IsNot Nothing Then
                    ' Delete is offered only once TaxEmploymentID is set, that is, for a record
                    ' that already exists.
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.HiddenOrBlanked
                End If

            End With
        End Sub

        ''' <summary>
        ''' Checks the required values in order and returns False at the first missing one, or True
        ''' when all pass. TaxAmtTextBox is not checked, and the other-income name is required only
        ''' when IsOther is True.
        ''' </summary>
        Public Function Main_IsValid() As Boolean
            With _cfg.Fields
                If .TaxReturnID Is Nothing Then Return False
                If .IncomeAmtTextBox.Value Is Nothing Then Return False
                If .IsOther = True AndAlso .OtherIncomeTypeNameTextBox.Value Is Nothing Then Return False
                If .TaxEmployerIDComboBox.SelectedValue Is Nothing Then Return False
                If .CurrencyIDComboBox.SelectedValue Is Nothing Then Return False
                If .IncomeTypeIDComboBox.SelectedValue Is Nothing Then Return False
                If .TaxPeriodIDComboBox.SelectedValue Is Nothing Then Return False
            End With
            Return True
        End Function

        Protected Function GetState() As State
            With _cfg.Fields
                ' The first two arguments are opposites, true when TaxEmploymentID is missing and
                ' when it is present. The last two compare IsOther with False and the final flag
                ' with True through GeneralHelpers.ExactMatch.
                Return New State(.TaxEmploymentID Is Nothing, .TaxEmploymentID IsNot Nothing, GeneralHelpers.ExactMatch(.IsOther, False), GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True))
            End With
        End Function

        ''' <summary>
        ''' Recomputes and caches State, then resets, sets and applies the state permission layer in
        ''' three passes over the controls, so each control is applied only after all the rules are
        ''' set. Example: an existing record on a return that is not final locks the employer combo
        ''' because of Edit, and also the other-name box when IsNotOther is True. A final return
        ''' makes every listed control, and both save and delete, read-only.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    'GET and CACHE STATE
                    _currentState = GetState()
                    'RESET PERMISSIONTYPES
                    .MainSaveButton.ControlPermissions.ResetState()
                    ' Resetting comes before the rules below, so each refresh starts from the
                    ' reset state rather than from the previous rules' results.
                    .MainDeleteButton.ControlPermissions.ResetState()
                    .IncomeAmtTextBox.ControlPermissions.ResetState()
                    .OtherIncomeTypeNameTextBox.ControlPermissions.ResetState()
                    .TaxAmtTextBox.ControlPermissions.ResetState()
                    .TaxEmployerIDComboBox.ControlPermissions.ResetState()
                    .CurrencyIDComboBox.ControlPermissions.ResetState()
                    .IncomeTypeIDComboBox.ControlPermissions.ResetState()
                    .TaxPeriodIDComboBox.ControlPermissions.ResetState()
                    'UPDATE PERMISSIONTYPES
                    If _currentState.TaxReturnStatusID_IsFinal = True Then .CurrencyIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly 'CURRENCYID
                    If _currentState.TaxReturnStatusID_IsFinal = True Then .IncomeAmtTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly 'INCOMEAMT
                    If _currentState.TaxReturnStatusID_IsFinal = True Then .IncomeTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly 'INCOMETYPEID
                    ' Some controls are set by two rules, as here and for the employer combo. Both
                    ' rules only ever set ReadOnly, so their order does not matter.
                    If _currentState.IsNotOther = True Then .OtherIncomeTypeNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly 'OTHERINCOMETYPENAME
                    If _currentState.TaxReturnStatusID_IsFinal = True Then .OtherIncomeTypeNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly 'OTHERINCOMETYPENAME
                    If _currentState.TaxReturnStatusID_IsFinal = True Then .TaxAmtTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly 'TAXAMT
                    ' In edit mode the employer can no longer be changed once the record exists.
                    If _currentState.Edit = True Then .TaxEmployerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly 'TAXEMPLOYERID
                    If _currentState.TaxReturnStatusID_IsFinal = True Then .TaxEmployerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly 'TAXEMPLOYERID
                    If _currentState.TaxReturnStatusID_IsFinal = True Then .TaxPeriodIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly 'TAXPERIODID
                    ' In a single-line If, statements joined by a colon all belong to the Then. So
                    ' both save and delete become read-only only when the return is final.
                    If _currentState.TaxReturnStatusID_IsFinal = True Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly : .MainDeleteButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly 'SAVEDELETEBUTTONS
                    'APPLY PERMISSIONTYPES (HANDLEDISABLED -> HANDLEREADONLY -> HANDLEENABLED)
                    .IncomeAmtTextBox.ControlPermissions.ApplyPermissionType()
                    .OtherIncomeTypeNameTextBox.ControlPermissions.ApplyPermissionType()
                    .TaxAmtTextBox.ControlPermissions.ApplyPermissionType()
                    .TaxEmployerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .CurrencyIDComboBox.ControlPermissions.ApplyPermissionType()
                    .IncomeTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                    .TaxPeriodIDComboBox.ControlPermissions.ApplyPermissionType()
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
        ''' Saves only when the save button is Enabled and the binder's Main_PreSave accepts. After
        ''' a successful Main_Save, the dialog either closes with OK or the screen reinitialises.
        ''' With neither IsCloseOnSave nor IsResetOnSave set, the current TaxEmploymentID is passed
        ''' through SpawnParameters so the refresh reloads the same record. With IsResetOnSave set,
        ''' the refresh runs without passing it.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
            Dim _isOK As Boolean = True
            With _cfg.Fields
                If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                    If _cfg.DataBinder.Main_PreSave() Then
                        Dim _result As Boolean = _cfg.DataBinder.Main_Save()
                        If _result And _isOK Then
                            If _cfg.IsCloseOnSave Then
                                _cfg.DialogForm.DialogResult = DialogResult.OK
                            Else
                                If _cfg.IsResetOnSave = False Then
                                    ' IsInitialised is cleared before Refresh, so Refresh treats
                                    ' the screen as not yet initialised.
                                    _cfg.IsInitialised = False
                                    _cfg.SpawnParameters.TaxEmploymentID = .TaxEmploymentID
                                    _cfg.Refresh()
                                End If
                            End If
                        End If
                        ' This check sits outside the close-on-save branch. So IsResetOnSave still
                        ' refreshes the screen when IsCloseOnSave has already set the dialog
                        ' result, and after a failed Main_Save nothing happens.
                        If _result And _isOK Then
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
        ''' Sets a Cancel result and closes the dialog directly, with no prompt even when the binder
        ''' is dirty. KeyDown's Alt+C path also reaches this.
        ''' </summary>
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields

                '8.1) SET DIALOG CLOSE RESULT AND CLOSE FORM
                _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
                _cfg.DialogForm.Close()

            End With
        End Sub

        ''' <summary>
        ''' Asks for confirmation first. The dialog result becomes OK only when DataBinder.Delete
        ''' returns True, so a declined or failed delete leaves the screen open.
        ''' </summary>
        Public Sub DeleteButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?") = DialogResult.Yes Then
                    If _cfg.DataBinder.Delete() Then
                        _cfg.DialogForm.DialogResult = DialogResult.OK
                    End If
                End If
            End With
        End Sub


#End Region

    End Class

#End Region

End Namespace
