' Runs the behaviour of an editor dialog for a tax payment record: keyboard shortcuts, field
' change handlers, validation, state-based locking of controls, and the Save, Cancel and Delete
' buttons. All work goes through the shared Configuration in _cfg, which holds the field controls,
' the data binder, the dialog form and the abort flag. Each editable control's change handler
' marks the binder dirty and calls Main_RefreshControlPermissions, which combines that flag with
' Main_IsValid to enable or disable Save. RefreshState builds a State from the record ID and the
' tax-return values that TaxReturnID_TextChanged loads, so those values must be set before it
' runs. The event handlers and RefreshState send exceptions to SetAbortAndClose and, in Finally,
' report a critical screen error whenever the abort flag is set.
Option Explicit On
Imports RalnoRo.WinForms.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Containers
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Enhanced
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports System.Drawing
Imports TELRAREL.Common.Structures.CacheItemException
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Forms.Base
Imports TELRAREL.Common.Helpers.RENNONOR

Namespace TaxPayment_NonUS.Editor
''' <summary>
''' Holds no UI state of its own apart from the last computed State and a dirty-flag copy;
''' everything else is read from or written to _cfg.Fields and _cfg.DataBinder.
''' </summary>
Public Class BusinessLogic

#Region " Fields "

    ''' <summary>
    ''' Shared screen configuration, fixed at construction, through which every method reaches the
    ''' controls, binder, dialog form and error handling.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Stays Nothing until RefreshState first runs, because only RefreshState assigns it, through
    ''' the auto-property's backing field.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State
    ''' <summary>
    ''' Starts False and is overwritten in Main_RefreshControlPermissions whenever the binder's
    ''' dirty flag differs from it.
    ''' </summary>
    Private mainFormPreviousIsDirty As Boolean 'Main form IsDirty status at the last permissions refresh

#End Region

#Region " Constructor "

    ''' <summary>
    ''' Keeps a reference to the configuration; no controls are touched here, so the handlers below
    ''' can only run once _cfg.Fields is populated.
    ''' </summary>
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

#End Region

#Region " Form Handlers "

    ''' <summary>
    ''' Form KeyDown handler
    ''' </summary>
    ''' <param name="e">KeyEventEventHandler parameters</param>
    ''' <remarks></remarks>
    Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)

        Try

            With _cfg

                ' Select Case True takes the first case whose expression is True, so each key
                ' press triggers at most one action.
                Select Case True

                    Case e.KeyCode = Keys.F7 'Next control
                        ' F7 and F8 call the same method and differ only in the Boolean passed, F8
                        ' passing True.
                        .SelectNextControl(.Screen.ActiveControl, False)

                    Case e.KeyCode = Keys.F8 'Prev Control
                        .SelectNextControl(.Screen.ActiveControl, True)

                    Case e.KeyCode = Keys.F12 'Highlight save button
                        .Fields.MainSaveButton.Highlight()

                    ' VB evaluates the comparison before And, so this reads as Alt held together
                    ' with S; the save only runs if the Save button currently has Allow
                    ' permission.
                    Case e.Alt And e.KeyCode = Keys.S 'Save Form

                        With .Fields.MainSaveButton
                            If .ControlPermissions.CurrentPermissionType = PermissionType.Allow Then
                                ' Selecting the button moves focus off the field being edited
                                ' before the save is invoked.
                                .Select()
                                ' Called through _cfg.BusinessLogic rather than directly; both
                                ' arguments are Nothing, which MainSaveButton_Click never reads.
                                _cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                            End If
                        End With

                    ' F11 only highlights the Cancel button; closing the dialog needs Alt+C or a
                    ' click.
                    Case e.KeyCode = Keys.F11 'Cancel Form
                        .Fields.MainCancelButton.Highlight()

                    Case e.Alt And e.KeyCode = Keys.C 'Cancel Form

                        With .Fields.MainCancelButton
                            If .ControlPermissions.CurrentPermissionType = PermissionType.Allow Then
                                .Select()
                                ' Cancelling closes the dialog immediately, with no prompt even if
                                ' the binder is dirty.
                                _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                            End If
                        End With

                    Case Else
                        'nuttin

                End Select

            End With

        Catch ex2 As ScreenDataException

            ' A ScreenDataException carries its own parameter text and user-facing message, which
            ' are passed on; other exceptions pass Nothing for those.
            _cfg.SetAbortAndClose(ex2, ex2.Message, ex2.ParameterText, ex2.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxPayment_NonUS\TaxPayment_NonUS.Editor\BusinessLogic.vb", "KeyDown")

        Catch genex As Exception

            _cfg.SetAbortAndClose(genex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxPayment_NonUS\TaxPayment_NonUS.Editor\BusinessLogic.vb", "KeyDown")

        Finally

            ' Runs on success as well as failure, so an abort flag already set on _cfg also raises
            ' the critical error here.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

#End Region

#Region " Control Handlers "


    ''' <summary>
    ''' Handles the TaxReturnID.TextChanged event.
    ''' </summary>
    ''' <param name="sender">Event parameters</param>
    ''' <param name="e">Event parameters</param>
    ''' <remarks>Quite simply, changes the value of a complex controls subcontrols to change in tandem with it.</remarks>
    Public Sub TaxReturnID_TextChanged(sender As Object, e As System.EventArgs)

        Try

            With _cfg.Fields

                'Sub Controls Logic
                If .TaxReturnID.HasValue Then
                    ' Each lookup fetches the tax return by ID and reads one field from it, so a
                    ' change of ID makes four separate Get calls; with no ID, each value falls
                    ' back to False or Nothing.
                    .InclSpouse_IsNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(Global.TELRAREL.Common.DAL.Silos.TaxReturn_Simple.Fields.INCLSPOUSE_ISNO, True)
                Else
                    .InclSpouse_IsNo = False
                End If

                If .TaxReturnID.HasValue Then
                    .IsVersion2OrGreater = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(Global.TELRAREL.Common.DAL.Silos.TaxReturn_Simple.Fields.ISVERSION2ORGREATER, True)
                Else
                    .IsVersion2OrGreater = False
                End If

                ' Called directly right after IsVersion2OrGreater is assigned so the payment-type
                ' label caption tracks the new value; moving this above the assignment would leave
                ' the caption one change behind.
                IsVersion2OrGreater_TextChanged(sender, e)

                If .TaxReturnID.HasValue Then
                    .TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(Global.TELRAREL.Common.DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL, True)
                Else
                    .TaxReturnStatusID_IsFinal = False
                End If

                If .TaxReturnID.HasValue Then
                    ' VersionNo is a nullable Integer, which GetState compares with 1 to decide
                    ' whether the payment type and TSJ type are locked.
                    .VersionNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Integer?)(Global.TELRAREL.Common.DAL.Silos.TaxReturn_Simple.Fields.VERSIONNO, True)
                Else
                    .VersionNo = Nothing
                End If

            End With

        Catch ex2 As ScreenDataException

            _cfg.SetAbortAndClose(ex2, ex2.Message, ex2.ParameterText, ex2.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxPayment_NonUS\TaxPayment_NonUS.Editor\BusinessLogic.vb", "TaxReturnID_TextChanged")

        Catch ex As Exception

            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxPayment_NonUS\TaxPayment_NonUS.Editor\BusinessLogic.vb", "TaxReturnID_TextChanged")

        Finally

            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    ''' <summary>
    ''' Marks the binder dirty on every selection change, even if the value returns to the one that
    ''' was loaded, then recomputes the button permissions.
    ''' </summary>
    Public Sub CountryIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

        Try

            With _cfg.Fields


                'Control Data Logic
                _cfg.DataBinder.IsDirty = True
                ' Recomputing here lets Save become enabled as soon as the last required field is
                ' filled in.
                Main_RefreshControlPermissions(UserInteractionType.NotSpecified)

            End With

        Catch ex2 As ScreenDataException

            _cfg.SetAbortAndClose(ex2, ex2.Message, ex2.ParameterText, ex2.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxPayment_NonUS\TaxPayment_NonUS.Editor\BusinessLogic.vb", "CountryIDComboBox_SelectedValueChanged")

        Catch genex As Exception

            _cfg.SetAbortAndClose(genex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxPayment_NonUS\TaxPayment_NonUS.Editor\BusinessLogic.vb", "CountryIDComboBox_SelectedValueChanged")

        Finally

            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    ''' <summary>
    ''' The currency selection is also required by Main_IsValid, so clearing it disables Save on
    ''' this refresh.
    ''' </summary>
    Public Sub CurrencyIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

        Try

            With _cfg.Fields


                'Control Data Logic
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.NotSpecified)

            End With

        Catch ex2 As ScreenDataException

            _cfg.SetAbortAndClose(ex2, ex2.Message, ex2.ParameterText, ex2.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxPayment_NonUS\TaxPayment_NonUS.Editor\BusinessLogic.vb", "CurrencyIDComboBox_SelectedValueChanged")

        Catch genex As Exception

            _cfg.SetAbortAndClose(genex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxPayment_NonUS\TaxPayment_NonUS.Editor\BusinessLogic.vb", "CurrencyIDComboBox_SelectedValueChanged")

        Finally

            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    ''' <summary>
    ''' TextChanged fires on each change to the text, so dirty marking and the validity check in
    ''' Main_IsValid run per keystroke.
    ''' </summary>
    Public Sub TaxAmtTextBox_TextChanged(sender As Object, e As System.EventArgs)

        Try

            With _cfg.Fields


                'Control Data Logic
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.NotSpecified)

            End With

        Catch ex2 As ScreenDataException

            _cfg.SetAbortAndClose(ex2, ex2.Message, ex2.ParameterText, ex2.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxPayment_NonUS\TaxPayment_NonUS.Editor\BusinessLogic.vb", "TaxAmtTextBox_TextChanged")

        Catch genex As Exception

            _cfg.SetAbortAndClose(genex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxPayment_NonUS\TaxPayment_NonUS.Editor\BusinessLogic.vb", "TaxAmtTextBox_TextChanged")

        Finally

            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    ''' <summary>
    ''' A date picker without a value fails Main_IsValid, so Save stays disabled until a date is
    ''' chosen.
    ''' </summary>
    Public Sub TaxDateDatePicker_ValueChanged(sender As Object, e As System.EventArgs)

        Try

            With _cfg.Fields


                'Control Data Logic
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.NotSpecified)

            End With

        Catch ex2 As ScreenDataException

            _cfg.SetAbortAndClose(ex2, ex2.Message, ex2.ParameterText, ex2.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxPayment_NonUS\TaxPayment_NonUS.Editor\BusinessLogic.vb", "TaxDateDatePicker_ValueChanged")

        Catch genex As Exception

            _cfg.SetAbortAndClose(genex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxPayment_NonUS\TaxPayment_NonUS.Editor\BusinessLogic.vb", "TaxDateDatePicker_ValueChanged")

        Finally

            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    ''' <summary>
    ''' Whether this selection is required depends on IsVersion2OrGreater, checked in Main_IsValid.
    ''' </summary>
    Public Sub TaxPaymentTypeIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

        Try

            With _cfg.Fields


                'Control Data Logic
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.NotSpecified)

            End With

        Catch ex2 As ScreenDataException

            _cfg.SetAbortAndClose(ex2, ex2.Message, ex2.ParameterText, ex2.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxPayment_NonUS\TaxPayment_NonUS.Editor\BusinessLogic.vb", "TaxPaymentTypeIDComboBox_SelectedValueChanged")

        Catch genex As Exception

            _cfg.SetAbortAndClose(genex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxPayment_NonUS\TaxPayment_NonUS.Editor\BusinessLogic.vb", "TaxPaymentTypeIDComboBox_SelectedValueChanged")

        Finally

            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    ''' <summary>
    ''' Like the other required combo boxes, an empty selection here keeps Save disabled.
    ''' </summary>
    Public Sub TaxTypeIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

        Try

            With _cfg.Fields


                'Control Data Logic
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.NotSpecified)

            End With

        Catch ex2 As ScreenDataException

            _cfg.SetAbortAndClose(ex2, ex2.Message, ex2.ParameterText, ex2.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxPayment_NonUS\TaxPayment_NonUS.Editor\BusinessLogic.vb", "TaxTypeIDComboBox_SelectedValueChanged")

        Catch genex As Exception

            _cfg.SetAbortAndClose(genex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxPayment_NonUS\TaxPayment_NonUS.Editor\BusinessLogic.vb", "TaxTypeIDComboBox_SelectedValueChanged")

        Finally

            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    ''' <summary>
    ''' TSJ type is required by Main_IsValid even when RefreshState has made the control read-only.
    ''' </summary>
    Public Sub TSJTypeIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

        Try

            With _cfg.Fields


                'Control Data Logic
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.NotSpecified)

            End With

        Catch ex2 As ScreenDataException

            _cfg.SetAbortAndClose(ex2, ex2.Message, ex2.ParameterText, ex2.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxPayment_NonUS\TaxPayment_NonUS.Editor\BusinessLogic.vb", "TSJTypeIDComboBox_SelectedValueChanged")

        Catch genex As Exception

            _cfg.SetAbortAndClose(genex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxPayment_NonUS\TaxPayment_NonUS.Editor\BusinessLogic.vb", "TSJTypeIDComboBox_SelectedValueChanged")

        Finally

            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    ''' <summary>
    ''' Handles the IsVersion2OrGreater.TextChanged event.
    ''' </summary>
    ''' <param name="sender">Event parameters</param>
    ''' <param name="e">Event parameters</param>
    ''' <remarks>Marks the payment type label as required for version 2 or greater.</remarks>
    Public Sub IsVersion2OrGreater_TextChanged(sender As Object, e As System.EventArgs)

        Try

            With _cfg.Fields

                'Sub Controls Logic
                If .IsVersion2OrGreater = True Then
                    .TaxPaymentTypeIDComboBox_Label.Caption = "Payment or Refund?: *"
                Else
                    .TaxPaymentTypeIDComboBox_Label.Caption = "Payment or Refund?: "
                End If

            End With

        Catch ex2 As ScreenDataException

            _cfg.SetAbortAndClose(ex2, ex2.Message, ex2.ParameterText, ex2.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxPayment_NonUS\TaxPayment_NonUS.Editor\BusinessLogic.vb", "IsVersion2OrGreater_TextChanged")

        Catch ex As Exception

            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxPayment_NonUS\TaxPayment_NonUS.Editor\BusinessLogic.vb", "IsVersion2OrGreater_TextChanged")

        Finally

            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub


#End Region

#Region " Main_ Logic "

    ''' <summary>
    ''' Sets only ModalPermissionType, a different property from the StatePermissionType that
    ''' RefreshState sets; the parameters do not change what this body computes.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing) 'V2

        With _cfg.Fields

            Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
            Dim isValid As Boolean = True

            ' Validation runs on every refresh, so Save reflects the current field values and not
            ' just the dirty flag.
            If Not Main_IsValid() Then isValid = False


            'If the IsDirty property has changed from last time (event, somewhere else), then
            If Not isDirty = mainFormPreviousIsDirty Then

                '...set mainFormPreviousIsDirty (bool) to the value of IsDirty - this is used only in this function - no code should interact with it.
                mainFormPreviousIsDirty = isDirty

            End If


            'Save button
            If isDirty AndAlso isValid Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disable
            End If


            'Cancel button
            If Not isDirty Then
                ' When nothing has changed the Cancel button returns to its default caption, and
                ' it reads "&Cancel" once there are edits.
                .MainCancelButton.ResetCaption()
            Else
                .MainCancelButton.Caption = "&Cancel"
            End If
            ' Cancel is allowed in every case so the user can always leave the dialog.
            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Allow


            'Delete button
            If .TaxPaymentID.HasValue Then
                .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
            Else
                .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Disable
            End If


        End With

    End Sub

    ''' <summary>
    ''' Returns False at the first required value that is missing and True only when all pass; the
    ''' order affects nothing but which check fails first.
    ''' </summary>
    Public Function Main_IsValid() As Boolean

        With _cfg.Fields

            If Not .TaxReturnID.HasValue Then Return False
            If Not .CountryIDComboBox.SelectedValue.HasValue Then Return False 'datatype is NOT string
            If Not .CurrencyIDComboBox.SelectedValue.HasValue Then Return False 'datatype is NOT string
            ' The amount is checked against Nothing only, so zero counts as entered.
            If .TaxAmtTextBox.Value Is Nothing Then Return False 'datatype is (DEFAULT) decimal
            If Not .TaxDateDatePicker.Value.HasValue Then Return False 'datatype is NOT DateTime
            Dim booleanSubControl1Value As Boolean? = .IsVersion2OrGreater
            ' Payment type is required only when IsVersion2OrGreater is True: with Nothing or
            ' False the line never returns, and with True and no selection it returns False.
            If booleanSubControl1Value.HasValue AndAlso Not .TaxPaymentTypeIDComboBox.SelectedValue.HasValue AndAlso booleanSubControl1Value Then Return False 'datatype is NOT String
            If Not .TaxTypeIDComboBox.SelectedValue.HasValue Then Return False 'datatype is NOT decimal?
            If Not .TSJTypeIDComboBox.SelectedValue.HasValue Then Return False 'datatype is NOT String
            Return True

        End With

    End Function

#End Region

#Region " RefreshState "

    ''' <summary>
    ''' The first two arguments are complementary, so exactly one is True depending on whether
    ''' TaxPaymentID has a value; the others pass the lookup values to GeneralHelpers.ExactMatch
    ''' with True or 1.
    ''' </summary>
    Protected Function GetState() As State

        With _cfg.Fields

            Return New State(
             Not .TaxPaymentID.HasValue,
             .TaxPaymentID.HasValue,
             GeneralHelpers.ExactMatch(.InclSpouse_IsNo, New Boolean?(True)),
             GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, New Boolean?(True)),
             GeneralHelpers.ExactMatch(.VersionNo, New Integer?(1))
            )

        End With

    End Function

    Public Sub RefreshState()

        Try

            With _cfg.Fields

                ' VB names are case-insensitive, so this writes the backing field of the ReadOnly
                ' CurrentState property, which callers can then read.
                _currentState = GetState()

                ' The same nine controls are reset here and applied at the end, so each refresh
                ' starts from a reset state instead of building on the previous one.
                .MainSaveButton.ControlPermissions.ResetState()
                .MainDeleteButton.ControlPermissions.ResetState()
                .CountryIDComboBox.ControlPermissions.ResetState()
                .CurrencyIDComboBox.ControlPermissions.ResetState()
                .TaxAmtTextBox.ControlPermissions.ResetState()
                .TaxDateDatePicker.ControlPermissions.ResetState()
                .TaxPaymentTypeIDComboBox.ControlPermissions.ResetState()
                .TaxTypeIDComboBox.ControlPermissions.ResetState()
                .TSJTypeIDComboBox.ControlPermissions.ResetState()

                ' Every rule below only sets ReadOnly and none sets Allow, so several rules on one
                ' control act as an OR: TSJ type, for example, is locked when editing, when the
                ' spouse is excluded, when the return is final, or when the version is 1.
                If _currentState.Edit Then
                    .CountryIDComboBox.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
                End If

                If _currentState.TaxReturnStatusID_IsFinal Then
                    .CountryIDComboBox.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
                End If

                If _currentState.TaxReturnStatusID_IsFinal Then
                    .CurrencyIDComboBox.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
                End If

                If _currentState.TaxReturnStatusID_IsFinal Then
                    .TaxAmtTextBox.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
                End If

                If _currentState.TaxReturnStatusID_IsFinal Then
                    .TaxDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
                End If

                If _currentState.Edit Then
                    .TaxPaymentTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
                End If

                If _currentState.TaxReturnStatusID_IsFinal Then
                    .TaxPaymentTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
                End If

                ' Locking payment type for version 1 fits the caption and validation rules, which
                ' require it only for version 2 or greater.
                If _currentState.VersionNoEquals1 Then
                    .TaxPaymentTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
                End If

                If _currentState.Edit Then
                    .TaxTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
                End If

                If _currentState.TaxReturnStatusID_IsFinal Then
                    .TaxTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
                End If

                If _currentState.Edit Then
                    .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
                End If

                If _currentState.InclSpouse_IsNo Then
                    .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
                End If

                If _currentState.TaxReturnStatusID_IsFinal Then
                    .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
                End If

                If _currentState.VersionNoEquals1 Then
                    .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
                End If

                ' A final tax return locks Save and Delete as well, on top of the modal Allow or
                ' Disable set in Main_RefreshControlPermissions.
                If _currentState.TaxReturnStatusID_IsFinal Then
                    .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
                    .MainDeleteButton.ControlPermissions.StatePermissionType = PermissionType.[ReadOnly]
                End If

                ' Applied only after every rule has run, so a later rule is not overridden by an
                ' earlier apply; Cancel is neither reset nor applied here.
                .CountryIDComboBox.ControlPermissions.ApplyPermissionType()
                .CurrencyIDComboBox.ControlPermissions.ApplyPermissionType()
                .TaxAmtTextBox.ControlPermissions.ApplyPermissionType()
                .TaxDateDatePicker.ControlPermissions.ApplyPermissionType()
                .TaxPaymentTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .TaxTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainDeleteButton.ControlPermissions.ApplyPermissionType()

            End With

        Catch ex2 As ScreenDataException

            _cfg.SetAbortAndClose(ex2, ex2.Message, ex2.ParameterText, ex2.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxPayment_NonUS\TaxPayment_NonUS.Editor\BusinessLogic.vb", "RefreshState")

        Catch ex As Exception

            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxPayment_NonUS\TaxPayment_NonUS.Editor\BusinessLogic.vb", "RefreshState")

        Finally

            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

#End Region

#Region " Form Button Handlers "


    ''' <summary>
    ''' Saves the form
    ''' </summary>
    ''' <param name="sender">Event parameters</param>
    ''' <param name="e">Event parameters</param>
    ''' <remarks></remarks>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

        ' success is never changed below, so the outcome depends only on tryOK; unlike the event
        ' handlers, this method has no Try block, so exceptions reach the caller.
        Dim success As Boolean = True

        With _cfg.Fields

            ' AndAlso skips Main_PreSave entirely when Save is not allowed, so a disabled button
            ' or a failed pre-save never reaches Main_Save.
            If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow AndAlso _cfg.DataBinder.Main_PreSave() Then

                Dim tryOK As Boolean = _cfg.DataBinder.Main_Save()

                If tryOK And success Then

                    ' After a successful save there are three paths: close with OK, reload the
                    ' record, or reset the form in the block below.
                    If _cfg.IsCloseOnSave Then

                        ' Setting DialogResult on a form shown as a dialog closes it with that
                        ' result.
                        _cfg.DialogForm.DialogResult = DialogResult.OK

                    Else

                        'Form re-initialise - sets IsInitialised property to False, then a bunch of .Refresh events are triggered

                        If Not _cfg.IsResetOnSave Then

                            _cfg.IsInitialised = False

                            ' The current TaxPaymentID is copied into the spawn parameters before
                            ' Refresh, so the reload uses this record's ID.
                            _cfg.SpawnParameters.TaxPaymentID = .TaxPaymentID

                            _cfg.Refresh()

                        End If

                    End If

                End If

                'Form reset - ONLY sets IsInitialised property false, then triggers single main form .Refresh event.
                If tryOK And success AndAlso _cfg.IsResetOnSave Then

                    _cfg.IsInitialised = False
                    _cfg.Refresh()

                End If

            End If

        End With

    End Sub


    ''' <summary>
    ''' Cancel the form
    ''' </summary>
    ''' <param name="sender">Event parameters</param>
    ''' <param name="e">Event parameters</param>
    ''' <remarks></remarks>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)

        With _cfg.Fields

            ' DialogResult is set before Close so the caller sees Cancel whether or not there were
            ' edits.
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
            _cfg.DialogForm.Close()

        End With

    End Sub


    ''' <summary>
    ''' Delete a record
    ''' </summary>
    ''' <param name="sender">Event parameters</param>
    ''' <param name="e">Event parameters</param>
    ''' <remarks></remarks>
    Public Sub DeleteButton_Click(sender As Object, e As EventArgs)

        With _cfg.Fields

            ' Nothing is deleted unless the user answers Yes.
            If RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = DialogResult.Yes Then
                ' The dialog closes with OK only when the binder reports a successful delete;
                ' otherwise it stays open with the record still shown.
                If _cfg.DataBinder.Delete Then _cfg.DialogForm.DialogResult = DialogResult.OK
            End If

        End With

    End Sub


#End Region

End Class
End Namespace
