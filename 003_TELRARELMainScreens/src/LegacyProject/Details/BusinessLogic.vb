' Backs a legacy-project details screen with button handlers, a state refresh and one data update.
' The add, edit and client buttons open other screens, seeded from values in the configuration's
' Fields. RefreshState builds a State from those fields, keeps it in _currentState and sets button
' visibility from it. The conversion button checks its flags and then calls
' LegacyProject_CanNotBeConverted, which asks the user to confirm, runs the data-layer procedure
' and refreshes the screen. Failures in KeyDown and RefreshState flag the configuration for abort
' and report a critical error.
Option Explicit On
Option Strict On

Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main.Helpers

Namespace LegacyProject.Details

    Public Class BusinessLogic

#Region "Stuff"

        ''' <summary>
        ''' Every handler reads and writes screen data only through this configuration, so it must
        ''' be passed in before any handler runs.
        ''' </summary>
        Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        Private ReadOnly _cfg As Configuration
#End Region

#Region "State Management"

        ''' <summary>
        ''' Stays Nothing until RefreshState first runs, so CurrentState is only meaningful after a
        ''' refresh.
        ''' </summary>
        Private _currentState As State

        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

#End Region

#Region "Button, Link and Menu Iten Click Handlers"

        Public Sub ADDPROJECTBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)

            With _cfg.Fields
                ' The editor opens as a dialog, pre-filled with the client, legacy project,
                ' complexity, type and tax year range from this screen.
                Dim sr As RalnoRo.WinForms.Layout.Screens.ScreenResult = App.MainForm.OpenDialog(GetType(Screens.Project.Editor.Configuration), New Screens.Project.Editor.SpawnParameters With {.ClientID = _cfg.Fields.ClientID, .LegacyProjectID = _cfg.Fields.LegacyProjectID, .ProjectComplexityID = _cfg.Fields.ProjectComplexityID, .ProjectTypeID = _cfg.Fields.ProjectTypeID, .TaxYearFrom = _cfg.Fields.TaxYearFrom, .TaxYearTo = _cfg.Fields.TaxYearTo})

                Dim frm As Screens.Project.Editor.Fields = CType(sr.Fields, Screens.Project.Editor.Fields)
                ' A project details screen opens only when the dialog was not cancelled and the
                ' editor's fields hold a ProjectID.
                If sr.Result <> DialogResult.Cancel Then
                    If frm.ProjectID.HasValue Then
                        MainForm.OpenScreen(GetType(Screens.Project.Details.Configuration), New Screens.Project.Details.SpawnParameters With {.ProjectID = frm.ProjectID}, False)
                    End If
                End If
            End With

        End Sub

        Public Sub EDITPROJECTBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)

            With _cfg.Fields
                App.MainForm.OpenScreen(GetType(Screens.Project.Details.Configuration), New Screens.Project.Details.SpawnParameters With {.ProjectID = _cfg.Fields.ProjectID}, False)
            End With

        End Sub

        Public Sub MAIN_EDITCLIENTBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)

            With _cfg.Fields
                App.MainForm.OpenScreen(GetType(Screens.Client.Details.Configuration), New Screens.Client.Details.SpawnParameters With {.ClientID = _cfg.Fields.ClientID}, False)
            End With

        End Sub

        Public Sub LegacyProject_CanNotBeConvertedButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields
                Dim IsConvertible As Boolean = .IsConvertible.Value
                Dim CanNotBeConverted As Boolean = .CanNotBeConverted.Value
                ' Exactly one of the two flags must be true. For example, both true gives a count
                ' of 2 and the "more than one" message; both false gives 0.
                Dim trueCount As Integer = GeneralHelpers.BoolCount(IsConvertible, CanNotBeConverted)

                If trueCount <> 1 Then
                    Dim errorText = String.Empty

                    If trueCount = 0 Then
                        errorText = "There is no valid action for this button"
                    End If
                    If trueCount > 1 Then
                        errorText = "There is more than one valid action for this button"
                    End If

                    ' The error is logged and shown, and the handler then exits, so the data layer
                    ' is never called for an ambiguous state.
                    MainForm.LogScreenRuntimeError(errorText)
                    MessageBoxHelper.ShowOK(errorText, False)
                    Exit Sub
                End If

                ' Both branches call the same method. The count check above ensures that only one
                ' of them runs.
                If IsConvertible Then
                    _cfg.BusinessLogic.LegacyProject_CanNotBeConverted()
                End If
                If CanNotBeConverted Then
                    _cfg.BusinessLogic.LegacyProject_CanNotBeConverted()
                End If

            End With

        End Sub

        ''' <summary>
        ''' F11, Alt+C and every other key all reach an Exit Sub without further action. The Try
        ''' still turns any exception into an abort-and-close.
        ''' </summary>
        Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

            Try
                With _cfg
                    If (e.KeyCode = Keys.F11) Then
                        Exit Sub
                    End If
                    If (e.Alt And e.KeyCode = Keys.C) Then
                        Exit Sub
                    End If


                    Exit Sub
                End With

            Catch ex As ScreenDataException
                ' A ScreenDataException passes its message, parameter text and user message
                ' through. A general exception passes only itself and the method name.
                _cfg.SetAbortAndClose(CType(ex, Exception), DirectCast(ex, Exception).Message, ex.ParameterText, ex.UserErrorMessage, , , "KeyDown")

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, , , , , , "KeyDown")

            Finally
                ' This runs whenever the configuration is flagged for abort, whether the flag was
                ' set by one of the catches above or earlier.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub

        Protected Function GetState() As State

            With _cfg.Fields
                ' The State's first flag comes from matching HasProject against False and its
                ' second from matching it against True. The argument order in the constructor call
                ' below must stay the same.
                Dim hasProject = GeneralHelpers.ExactMatch(.HasProject, False)
                Dim hasNoProject = GeneralHelpers.ExactMatch(.HasProject, True)
                Dim isNotConvertible = GeneralHelpers.ExactMatch(.IsNotConvertible, True)


                Return New State(hasProject, hasNoProject, isNotConvertible)

            End With

        End Function

        Public Sub RefreshState()

            Try
                With _cfg.Fields
                    ' The state is captured once, so all three visibility rules below see the same
                    ' snapshot of the fields.
                    _currentState = GetState()

                    ' All four controls are reset before any rule is set. MainTab gets no state
                    ' rule here but is still reset and reapplied.
                    .MainTab.ControlPermissions.ResetState()
                    .AddProjectButton.ControlPermissions.ResetState()
                    .EditProjectButton.ControlPermissions.ResetState()
                    .LegacyProject_CanNotBeConvertedButton.ControlPermissions.ResetState()

                    If _currentState.IsNotConvertible Then
                        .AddProjectButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.NotVisible
                    End If
                    If _currentState.HasNoProject Then
                        .EditProjectButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.NotVisible
                    End If
                    If _currentState.HasProject Then
                        .LegacyProject_CanNotBeConvertedButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.NotVisible
                    End If

                    ' Rules take effect only when applied, so each control changed above must also
                    ' be applied here.
                    .AddProjectButton.ControlPermissions.ApplyPermissionType()
                    .EditProjectButton.ControlPermissions.ApplyPermissionType()
                    .LegacyProject_CanNotBeConvertedButton.ControlPermissions.ApplyPermissionType()
                    .MainTab.ControlPermissions.ApplyPermissionType()


                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(CType(ex, Exception), DirectCast(ex, Exception).Message, ex.ParameterText, ex.UserErrorMessage, , , "RefreshState")

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, , , , , , "RefreshState")

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

#End Region


#Region "Business Logic"

        ''' <summary>
        ''' Returns False when the user answers No or the procedure fails, and True on success. When
        ''' LegacyProjectID has no value, Exit Function returns the default False.
        ''' </summary>
        Friend Function LegacyProject_CanNotBeConverted() As Boolean

            With _cfg.Fields
                If Not .LegacyProjectID.HasValue Then
                    MessageBoxHelper.ShowOK("LegacyProjectID Is Nothing", False)
                    Exit Function
                End If

                Dim question = "Are you sure you want to {0} the conversion list?"
                ' When CanNotBeConverted is true, the question reads "Are you sure you want to add
                ' this Legacy Project to the conversion list?"; otherwise it uses "remove ...
                ' from".
                Dim formattedQuestion = String.Format(question, If(.CanNotBeConverted, "add this Legacy Project to", "remove this Legacy Project from"))

                ' The template is never empty, so the confirmation is always shown. Answering No
                ' returns before the data layer is called.
                If Not String.IsNullOrEmpty(formattedQuestion) AndAlso MessageBoxHelper.ShowYesNo(formattedQuestion, False) = DialogResult.No Then
                    Return False
                End If

                Dim success As Boolean = True
                ' Sends the legacy project ID and the current CanNotBeConverted value.
                Dim result As ProcResult = TELRAREL.Common.Helpers.RENNONOR.DataLayer.LegacyProject_CanNotBeConverted.Execute(.LegacyProjectID, .CanNotBeConverted.Value)

                If Not result.Success Then
                    success = False

                    ' Only failures that are not validation failures are logged, but the user sees
                    ' the error message in both cases.
                    If result.IsNotValidation Then
                        MainForm.LogScreenProcResultError(result)
                    End If

                    MessageBoxHelper.ShowOK(result.UserErrorMessage(), False)
                End If

                ' The refresh runs after both success and failure, following any error message, so
                ' the screen reloads its data either way.
                _cfg.Refresh()

                Return success
            End With

        End Function

#End Region

    End Class

End Namespace
