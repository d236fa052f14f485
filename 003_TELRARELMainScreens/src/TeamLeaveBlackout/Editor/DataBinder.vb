Option Explicit On
Option Strict On
Option Infer On

Imports System.Collections.Generic
Imports TELRAREL.Common.DAL.Silos.TeamLeaveBlackout.Fields
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers

Namespace TeamLeaveBlackout.Editor

#Region "DataBinder Class"

''' <summary>
''' Moves data between the database cache and the screen controls, and uses IsDirty to track whether
''' the user has unsaved changes.
''' </summary>
Public Class DataBinder

#Region "Private Member Vars"

    Private ReadOnly _cfg As Configuration

#End Region

#Region "Public Properties"

    Public Property IsDirty As Boolean = False

#End Region

#Region "Public Sub New"

    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration
        IsDirty = False
    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' With a key, it fetches the record and throws ScreenDataException if the fetch fails or does
    ''' not return exactly one row. Without a key, it clears the cache for an insert.
    ''' </summary>
    Private Sub LoadScreenData()

        With _cfg.Fields

            If .TeamLeaveBlackoutID.HasValue Then

                'Load this items data in from the db using the table API
                Dim ci As CacheItem = RENNONOR.DataLayer.TeamLeaveBlackout.Get(.TeamLeaveBlackoutID, Nothing, Nothing, Nothing)

                If Not ci.Success Then
                    Throw New ScreenDataException(ci, False, False)
                End If

                If Not ci.IsSingleRow Then
                    Throw New ScreenDataException(ci, True, False)
                End If

                'All correct, so store the SCREENDATA 
                SCREENDATA.CacheItem = ci

            Else

                'We are doing an insert (that is to say adding a new record) so nothing to do
                SCREENDATA.CacheItem = Nothing

            End If
        End With

    End Sub

    Public Sub RefreshControls()

        With _cfg.Fields

            ' Events are suppressed while the controls are filled, so the ValueChanged handlers do
            ' not see the load as user edits. Every exit path must switch suppression back off.
            WFSV.IsSuppressEvents = True

            If Not _cfg.IsInitialised Then

                'As we are doing an INSERT we need to clear the Key field

                .TeamLeaveBlackoutID = Nothing

                'The date controls need to be set as blank to match their blank initial values
                .FromDateDatePicker.Value = Nothing
                .ToDateDatePicker.Value = Nothing

                ' The key comes from the spawn parameters, so a screen launched without one stays
                ' in insert mode.
                .TeamLeaveBlackoutID = _cfg.SpawnParameters.TeamLeaveBlackoutID

            End If

            'Get the current values of SCREENDATA into the screen controls
            Try
                LoadScreenData()
            Catch
                WFSV.IsSuppressEvents = False
                Throw
            End Try

            ' Suppression is switched back off before leaving early, otherwise every later control
            ' event would be ignored.
            If _cfg.IsAbortAndClose Then
                WFSV.IsSuppressEvents = False
                Exit Sub
            End If

            'Refresh the screen controls with values from SCREENDATA cache
            If .TeamLeaveBlackoutID.HasValue Then .FromDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(FROMDATE, True)
            If .TeamLeaveBlackoutID.HasValue Then .ToDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(TODATE, True)

            WFSV.IsSuppressEvents = False

            'We've just refreshed the screen controls so there can't be unsaved changes yet
            IsDirty = False

        End With
    End Sub

    Public Sub SetControlInitialValues()

        'Set the initial property of controls to their refreshed value - which,
        'they were set to from the db. At any point the initial value can be
        'checked against the actual value and hence see if a control has been
        'changed by the user (now) but not saved to the db

        With _cfg.Fields

            .FromDateDatePicker.InitialValue = .FromDateDatePicker.Value
            .ToDateDatePicker.InitialValue = .ToDateDatePicker.Value

        End With
    End Sub

#End Region

#Region "Friend Methods"

    ''' <summary>
    ''' Returns True only when no validation messages were collected. Any messages are shown
    ''' together, one per line, and the save is stopped.
    ''' </summary>
    Public Function Main_PreSave() As Boolean

        Dim sb As New List(Of String)

        With _cfg.Fields

            'Validation errors found, so display them for the user to see (stop the save)
            If sb.Count > 0 Then MessageBoxHelper.ShowOK($"{String.Join(ControlChars.NewLine, sb)}", False)

            Return sb.Count = 0

        End With

    End Function

    ''' <summary>
    ''' The key passed here is Nothing for a new record. On success the returned key is stored, so a
    ''' later save from this screen passes it.
    ''' </summary>
    Public Function Main_Save() As Boolean

        With _cfg.Fields

            'Do the update
            Dim pr As ProcResult = RENNONOR.DataLayer.TeamLeaveBlackout.Save(
                                      .FromDateDatePicker.Value,
                                       .TeamLeaveBlackoutID, .ToDateDatePicker.Value)

            If pr.Success Then
                'Store the pkey value that has been returned back into the screen control (which it will already be bound to)
                .TeamLeaveBlackoutID = pr.ReturnValue

                'It's all working
                IsDirty = False
            Else
                'Something failed, so ...

                'If its a system/database level error then log it in the screen error table
                If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)

                'Let the user know about the error
                MessageBoxHelper.ShowOK(pr.UserErrorMessage(Nothing, Nothing), False)
            End If

            'Store the RowVersion validation
            _cfg.HasRowVersionValidation = pr.HasRowVersionValidation

            'Return to caller whether the save worked or not
            Return pr.Success

        End With

    End Function

    ''' <summary>
    ''' Returns True only when the database delete succeeded. Failures are logged when they are not
    ''' validation errors, and are always shown to the user.
    ''' </summary>
    Public Function Delete() As Boolean

        With _cfg.Fields

            'Delete this item from the database
            Dim pr As ProcResult = RENNONOR.DataLayer.TeamLeaveBlackout.Delete(.TeamLeaveBlackoutID)

            If pr.Success Then
                Return True
            Else

                'If its a system/database level error then log it in the screen error table
                If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)

                'Let the user know about the error
                MessageBoxHelper.ShowOK(pr.UserErrorMessage(Nothing, Nothing), False)
                Return False
            End If

        End With

    End Function

#End Region

End Class

#End Region

End Namespace
