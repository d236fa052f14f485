' Sets up and drives the edit dialog. Initialise checks the user's group permission, then creates
' the fields, data binder, business logic, controller and view, each given this object as its
' shared hub. ShowScreen clears cached screen data, refreshes, and records the controls' initial
' values. Refresh reloads controls only when needed, recomputes modal then state permissions, and
' sets focus. Key presses go to the business logic, and the focus helpers walk the dialog form's
' tab-stop controls.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main
Imports System.Windows.Forms

Namespace TaxReturn_BFR.Editor
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Public Property SpawnParameters As SpawnParameters
        ''' <summary>
        ''' With these defaults a successful save closes the dialog with OK, and the reset-on-save
        ''' path stays unused unless the flags are changed.
        ''' </summary>
        Friend Property IsCloseOnSave As Boolean = True
        Friend Property IsResetOnSave As Boolean = False

        ''' <summary>
        ''' Returning Object makes the calls made through Screen late-bound, so members such as
        ''' ActiveControl, GetNextControl and SelectNextControl are resolved at run time.
        ''' </summary>
        Friend ReadOnly Property Screen As Object
            Get
                Return DialogForm
            End Get
        End Property
        Friend ReadOnly Property BusinessLogic As BusinessLogic
            Get
                Return _businessLogic
            End Get
        End Property
        Friend ReadOnly Property DataBinder As DataBinder
            Get
                Return _dataBinder
            End Get
        End Property
        Friend ReadOnly Property Fields As Fields
            Get
                Return CType(_fields, Fields)
            End Get
        End Property
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                ' Checks for the cancel button by the focused control's name, so the comparison
                ' relies on a control named exactly "CancelButton".
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property
        ''' <summary>
        ''' Flags, size and titles are set before the permission check. A denied user returns before
        ''' anything is built, which leaves the fields, binder and logic as Nothing.
        ''' </summary>
        Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
            IsInitialised = False
            ClearAbortAndClose()

            DialogWidth = 310
            DialogHeight = 255

            ScreenName = "TaxReturn_BFR.Editor"
            ScreenTitle = "Bona Fide Residence (BFR)"

            If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = PermissionType.AccessDenied Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"),
                             "You do not have permission to access to this screen", "Initialise")
                Return
            End If

            Try
                ' Each part is created only when missing, so a later Initialise keeps the existing
                ' instances and replaces only the spawn parameters and flags.
                If IsNothing(_fields) Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

            Catch ex As ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText,
                                 ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_BFR\TaxReturn_BFR.Editor\Configuration.vb", "Initialise")
            Catch ex As Exception
                SetAbortAndClose(ex, Nothing, Nothing,
                                Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_BFR\TaxReturn_BFR.Editor\Configuration.vb", "Initialise")
            Finally
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        Public Overrides Sub ApplyInitialPermissions()
            With Me.Fields
                .BFRYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .BFRYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .SpouseBFRYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .SpouseBFRYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()

            End With
        End Sub
        Public Overrides Sub ShowScreen()

            ' The three cache items are cleared while IsSuppressEvents is set, and the flag is
            ' restored before Refresh runs.
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            SCREENDATA.BFRYNAnswerIDComboBox_CACHEITEM = Nothing
            SCREENDATA.SpouseBFRYNAnswerIDComboBox_CACHEITEM = Nothing
            WFSV.IsSuppressEvents = False

            ' IsInitialised is still False from Initialise, so this Refresh reloads the controls.
            ' It becomes True only after the initial values are recorded.
            Refresh()
            ' Pressing Enter in the dialog triggers the save button.
            DialogForm.AcceptButton = Me.Fields.MainSaveButton.ButtonControl
            Me.DataBinder.SetControlInitialValues()
            IsInitialised = True
        End Sub
        Public Overrides Sub Refresh()
            Try

                ' Controls reload when the screen is not initialised, the binder is dirty or the
                ' screen data is not valid; otherwise the current values stay. Modal permissions
                ' are computed before state permissions, then focus is set.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
                    _dataBinder.RefreshControls()
                End If
                IsContentShowing = True
                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Refresh)
                BusinessLogic.RefreshState()
                SelectInitialControl()

                If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
            Catch ex As ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText,
                                 ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_BFR\TaxReturn_BFR.Editor\Configuration.vb", "Refresh")
            Catch ex As Exception
                SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_BFR\TaxReturn_BFR.Editor\Configuration.vb", "Refresh")
            Finally
                ' Unlike the other handlers, a critical error is reported here only when
                ' IsNotValidation also holds.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen()
        End Function
        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub
        ''' <summary>
        ''' Focuses the configured initial control, or otherwise the first tab-stop control on the
        ''' form.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            If Not InitialControl Is Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else : SelectFirstControl()
            End If
        End Sub

        ''' <summary>
        ''' Recurses past controls whose TabStop is off. Each call raises currentIndex by one, so
        ''' with the default limit of 50 the 51st call returns Nothing. The recursive calls always
        ''' search forward whatever isForward is. Nothing is also returned when the form has no next
        ''' control.
        ''' </summary>
        Friend Function GetNextControl(currentControl As Windows.Forms.Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Windows.Forms.Control
            currentIndex += 1
            If currentIndex > limit Then Return Nothing
            Dim nextCtl As Windows.Forms.Control =
                         Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
            If Not nextCtl Is Nothing Then
                If Not nextCtl.TabStop Then
                    Return GetNextControl(nextCtl, True, currentIndex, limit)
                Else
                    Return nextCtl
                End If
            End If
        End Function
        ''' <summary>
        ''' With wrap True, F8 on the last control moves to the first and F7 on the first moves to
        ''' the last.
        ''' </summary>
        Friend Sub SelectNextControl(currentControl As Windows.Forms.Control, isForward As Boolean)
            Screen.SelectNextControl(ctl:=currentControl,
                                     forward:=isForward,
                                     tabStopOnly:=True,
                                     nested:=True,
                                     wrap:=True)
        End Sub
        ''' <summary>
        ''' Starting from the form itself selects its first tab-stop control. If that control is a
        ''' NonMaskedTextBox, its text selection is reset.
        ''' </summary>
        Friend Sub SelectFirstControl()
            Screen.SelectNextControl(ctl:=Screen,
                                     forward:=True,
                                     tabStopOnly:=True,
                                     nested:=True,
                                     wrap:=True)
            If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
                CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
            End If
        End Sub

    End Class


End Namespace
