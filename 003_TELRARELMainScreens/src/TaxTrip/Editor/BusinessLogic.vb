' Backs a tax-trip editor dialog: it reads the screen's fields, data binder and dialog form
' through the shared Configuration and decides what the user may edit, save, cancel or delete.
' Edits to the input controls mark the binder dirty and then call Main_RefreshControlPermissions,
' which uses Main_IsValid to enable Save only for a dirty, complete record. Changing TaxReturnID
' loads flags from the tax return, and GetState turns those flags into a State snapshot.
' RefreshState uses that snapshot to make inputs and buttons read-only. Most handlers send
' exceptions to SetAbortAndClose and raise MainForm.ScreenCriticalError once the configuration is
' flagged to abort.
Imports TELRAREL.Common
Imports TELRAREL.Common.Constants
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main.Screens.TaxTrip.Editor
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Helpers
Imports System.Windows.Forms

Namespace TaxTrip.Editor

Public Class BusinessLogic

    ''' <summary>
    ''' Shared screen configuration passed in by the constructor; every field, button, the data
    ''' binder and the dialog form are reached through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#Region "Properties"

    ' ===========================================================
    ' Form-specific business properties
    ' ===========================================================

    Private _currentState As State

    ''' <summary>
    ''' Snapshot built by the most recent RefreshState call; other code reads it to see the flags
    ''' that locked the controls.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property

#End Region

#Region "Constructor"

    ' ===========================================================
    ' Form-specific constructor
    ' ===========================================================

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

#End Region

#Region "Shortcut Keys"

    ''' <summary>
    ''' Keyboard shortcuts: F7 and F8 move focus backwards and forwards from the active control, F12
    ''' and F11 only highlight Save and Cancel, and Alt+S or Alt+C act on the button.
    ''' </summary>
    Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)

        Try
#Disable Warning IDE0059 ' Unnecessary assignment of a value
            With _cfg
            End With
#Enable Warning IDE0059 ' Unnecessary assignment of a value

            If e.KeyCode = Keys.F7 Then
                ' The second argument is the direction flag: False walks backwards, True walks
                ' forwards.
                _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
            ElseIf e.KeyCode = Keys.F8 Then
                _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

            ElseIf e.KeyCode = Keys.F12 Then
                _cfg.Fields.MainSaveButton.Highlight()
            ElseIf e.Alt And e.KeyCode = Keys.S Then
                With _cfg
                    ' The Alt+S path checks the same Write permission the mouse path needs, so a
                    ' locked or disabled Save cannot be triggered from the keyboard.
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Write Then
                        .Fields.MainSaveButton.Select()
                        ' The click handler is called directly with no sender or event args, and
                        ' neither handler reads them.
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                End With
            ElseIf e.KeyCode = Keys.F11 Then
                _cfg.Fields.MainCancelButton.Highlight()
            ElseIf e.Alt And e.KeyCode = Keys.C Then
                With _cfg
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Write Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                End With
            End If

        Catch ex As ScreenDataException
            ' A ScreenDataException carries its parameter text and a message for the user, so
            ' those are passed on; any other exception is recorded as it stands.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' Runs on every path, so a failure in either catch above leads to the critical-error
            ' screen.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

#End Region

#Region "Screen-level value change events"

    ''' <summary>
    ''' Caches three values from the selected tax return on the field set so that GetState can read
    ''' them without another database query.
    ''' </summary>
    Public Sub TaxReturnID_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            With _cfg.Fields
                If .TaxReturnID.HasValue Then
                    ' Each value is fetched with its own TaxReturn_Simple.Get call, so one change
                    ' of tax return runs three lookups.
                    .InclSpouse_IsNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_Simple.Fields.INCLSPOUSE_ISNO, True)
                Else
                    ' With no tax return selected the flags fall back to False and VersionNo to
                    ' Nothing, so none of the restrictions tied to them apply.
                    .InclSpouse_IsNo = False
                End If

                If .TaxReturnID.HasValue Then
                    .TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Boolean)(DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL, True)
                Else
                    .TaxReturnStatusID_IsFinal = False
                End If

                If .TaxReturnID.HasValue Then
                    .VersionNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Integer?)(DAL.Silos.TaxReturn_Simple.Fields.VERSIONNO, True)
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
    ''' Picking an arrival date marks the record unsaved and reruns the permission check, so Save
    ''' turns on as soon as the form becomes complete.
    ''' </summary>
    Public Sub ArrivalDateDatePicker_ValueChanged(sender As Object, e As EventArgs)
        Try
#Disable Warning IDE0059 ' Unnecessary assignment of a value
            With _cfg.Fields
            End With
#Enable Warning IDE0059 ' Unnecessary assignment of a value
            _cfg.DataBinder.IsDirty = True

#Disable Warning BC42016
            Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.DataChange)
#Enable Warning BC42016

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

    Public Sub DepartureDateDatePicker_ValueChanged(sender As Object, e As EventArgs)
        Try
#Disable Warning IDE0059 ' Unnecessary assignment of a value
            With _cfg.Fields
            End With
#Enable Warning IDE0059 ' Unnecessary assignment of a value
            ' Uses the same dirty-then-refresh steps as the arrival date; the refresh has to come
            ' after IsDirty is set, because it reads that flag.
            _cfg.DataBinder.IsDirty = True

#Disable Warning BC42016
            Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.DataChange)
#Enable Warning BC42016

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

    Public Sub TSJTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
#Disable Warning IDE0059 ' Unnecessary assignment of a value
            With _cfg.Fields
            End With
#Enable Warning IDE0059 ' Unnecessary assignment of a value
            ' Changing the selected value counts as an edit in the same way as a typed change.
            _cfg.DataBinder.IsDirty = True

#Disable Warning BC42016
            Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.DataChange)
#Enable Warning BC42016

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

    Public Sub WorkingDaysTextBox_TextChanged(sender As Object, e As EventArgs)

        Try
#Disable Warning IDE0059 ' Unnecessary assignment of a value
            With _cfg.Fields
            End With
#Enable Warning IDE0059 ' Unnecessary assignment of a value
            ' Every keystroke reaches this handler, so Save is re-evaluated for each change to the
            ' working-days text.
            _cfg.DataBinder.IsDirty = True

#Disable Warning BC42016
            Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.DataChange)
#Enable Warning BC42016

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

#End Region

#Region "Standard Data-driven screen functions"

    ''' <summary>
    ''' Sets the modal permissions of the three main buttons from two facts: whether the binder is
    ''' dirty and whether Main_IsValid passes.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(Optional userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.None, Optional gridName As String = Nothing)
        Static LastDataBound As Boolean

#Disable Warning IDE0059 ' Unnecessary assignment of a value
        With _cfg.Fields
        End With
#Enable Warning IDE0059 ' Unnecessary assignment of a value

        Dim dataBound As Boolean = _cfg.DataBinder.IsDirty

        Dim currentlyValid As Boolean = True

        If Not Main_IsValid() Then
            currentlyValid = False
        End If

        If dataBound <> LastDataBound Then
            LastDataBound = dataBound
        End If

        ' Save is writable only when both hold; for example, a dirty form with no departure date
        ' leaves it Disabled.
        If dataBound AndAlso currentlyValid Then
            _cfg.Fields.MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Write
        Else
            _cfg.Fields.MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
        End If

        ' While nothing has changed Cancel keeps its default caption; once the data is dirty it
        ' reads "&Cancel", and the ampersand makes C its access key.
        If Not dataBound Then
            _cfg.Fields.MainCancelButton.ResetCaption()
        Else
            _cfg.Fields.MainCancelButton.Caption = "&Cancel"
        End If

        ' Cancel is always writable, so the user can leave the dialog even when the form is
        ' invalid.
        _cfg.Fields.MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Write

        ' Delete is enabled only for a saved trip, that is, one that already has a TaxTripID.
        If _cfg.Fields.TaxTripID.HasValue Then
            _cfg.Fields.MainDeleteButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Write
        Else
            _cfg.Fields.MainDeleteButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
        End If
    End Sub

    ''' <summary>
    ''' Returns False at the first empty required value, checking in order the tax return, arrival
    ''' date, departure date, trip type and working days; it returns True only when all five are
    ''' present.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
        With _cfg.Fields
            If Not .TaxReturnID.HasValue() Then
                Return False
            End If

            If Not .ArrivalDateDatePicker.Value.HasValue() Then
                Return False
            End If

            If Not .DepartureDateDatePicker.Value.HasValue() Then
                Return False
            End If

            If Not .TSJTypeIDComboBox.SelectedValue.HasValue() Then
                Return False
            End If

            ' Working days is tested for Nothing rather than HasValue, so an entered zero still
            ' counts as present.
            If .WorkingDaysTextBox.Value Is Nothing Then
                Return False
            End If

            Return True
        End With
    End Function

#End Region

#Region "State"

    ''' <summary>
    ''' Builds the State from the current fields: the first two arguments show whether the trip is
    ''' unsaved or already has an ID, and the rest compare the cached flags with True and VersionNo
    ''' with 1.
    ''' </summary>
    Protected Function GetState() As State
        With _cfg.Fields
            Return New State(
                (Not (.TaxTripID.HasValue)),
                .TaxTripID.HasValue,
                GeneralHelpers.ExactMatch(.HasProformaData, True),
                GeneralHelpers.ExactMatch(.InclSpouse_IsNo, True),
                GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True),
                GeneralHelpers.ExactMatch(.VersionNo, 1))
        End With
    End Function

    ''' <summary>
    ''' Recomputes the snapshot and applies its read-only rules to the four inputs and to Save and
    ''' Delete.
    ''' </summary>
    Public Sub RefreshState()

        Try

            With _cfg.Fields
                _currentState = GetState()

                ' Clearing the state permissions first stops a lock left from an earlier snapshot
                ' from lasting after its flag has been cleared.
                .MainSaveButton.ControlPermissions.ResetState()
                .MainDeleteButton.ControlPermissions.ResetState()
                .ArrivalDateDatePicker.ControlPermissions.ResetState()
                .DepartureDateDatePicker.ControlPermissions.ResetState()
                .TSJTypeIDComboBox.ControlPermissions.ResetState()
                .WorkingDaysTextBox.ControlPermissions.ResetState()

                ' A final tax-return status locks the arrival and departure dates, the trip type,
                ' the working days, Save and Delete.
                If (_currentState.TaxReturnStatusID_IsFinal) Then
                    .ArrivalDateDatePicker.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Read
                End If

                If (_currentState.TaxReturnStatusID_IsFinal) Then
                    .DepartureDateDatePicker.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Read
                End If

                ' The trip type becomes read-only if any one of four flags is set: proforma data,
                ' InclSpouse_IsNo, final status or version 1. For example, a non-final version-2
                ' return that has proforma data still locks only this combo box.
                If (_currentState.HasProformaData) Then
                    .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Read
                End If

                If (_currentState.InclSpouse_IsNo) Then
                    .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Read
                End If

                If (_currentState.TaxReturnStatusID_IsFinal) Then
                    .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Read
                End If

                If (_currentState.VersionNoEquals1) Then
                    .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Read
                End If

                If (_currentState.TaxReturnStatusID_IsFinal) Then
                    .WorkingDaysTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Read
                End If

                If (_currentState.TaxReturnStatusID_IsFinal) Then
                    .MainSaveButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Read
                    .MainDeleteButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Read
                End If

                ' Apply runs only after all the state flags are set, so each control takes its
                ' combined result once.
                .ArrivalDateDatePicker.ControlPermissions.ApplyPermissionType()
                .DepartureDateDatePicker.ControlPermissions.ApplyPermissionType()
                .TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .WorkingDaysTextBox.ControlPermissions.ApplyPermissionType()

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

#End Region

#Region "AutoFill/AutoComplete Events"

#End Region

#Region "Button Click Events"

    ''' <summary>
    ''' Saves only when Save is writable and PreSave succeeds, then closes the dialog, reloads the
    ''' same trip or resets the form, depending on the configuration.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
        Dim cancel As Boolean = True

        With _cfg.Fields
            If .MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Write Then
                If _cfg.DataBinder.Main_PreSave() Then
                    Dim result As Boolean = _cfg.DataBinder.Main_Save()

                    ' The cancel flag is never changed in this method, so both checks depend only
                    ' on the result of Main_Save.
                    If result And cancel Then

                        If (_cfg.IsCloseOnSave) Then
                            _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
                        ElseIf (Not (_cfg.IsResetOnSave)) Then
                            _cfg.IsInitialised = False
                            _cfg.SpawnParameters.TaxTripID = .TaxTripID
                            _cfg.Refresh()
                        End If
                    End If

                    If result And cancel Then
                        ' Reset-on-save refreshes without setting a TaxTripID; it is tested
                        ' separately, so it also runs after the close-on-save branch when both
                        ' options are set.
                        If (_cfg.IsResetOnSave) Then
                            _cfg.IsInitialised = False
                            _cfg.Refresh()
                        End If
                    End If
                End If
            End If
        End With
    End Sub

    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
#Disable Warning IDE0059 ' Unnecessary assignment of a value
        With _cfg.Fields
        End With
#Enable Warning IDE0059 ' Unnecessary assignment of a value

        ' Sets DialogResult to Cancel and closes the dialog without saving, whether or not the
        ' data is dirty.
        _cfg.DialogForm.DialogResult = DialogResult.Cancel
        _cfg.DialogForm.Close()
    End Sub

    Public Sub DeleteButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields

            ' The record is deleted only after the user answers Yes, and the dialog reports OK
            ' only if Delete succeeds, so a failed delete leaves the dialog open.
            If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = DialogResult.Yes Then
                If _cfg.DataBinder.Delete() Then
                    _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
                End If
            End If

        End With
    End Sub

#End Region

End Class

End Namespace
