' Sets up the advance child tax credit editor dialog and runs its lifecycle. Initialise checks the
' user's TDO Submissions permission, then creates the Fields, DataBinder, BusinessLogic,
' Controller and View, all sharing this configuration. ShowScreen runs Refresh, makes Save the
' dialog's accept button, records the initial control values and marks the screen initialised.
' Refresh reloads controls only when needed, then has BusinessLogic recompute button permissions
' and state locks before focusing a control. The focus helpers here serve the F7 and F8 shortcuts
' and the initial selection.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Interfaces

Namespace TaxAdvanceChildTaxCredit.Editor

    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

#Region "Constructors"

        ''' <summary>
        ''' By default a successful save closes the dialog, and reset-on-save is off.
        ''' </summary>
        Public Sub New()

            IsCloseOnSave = True
            IsResetOnSave = False

        End Sub

#End Region

#Region "Private Fields"

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

#End Region

#Region "Exposed Properties"

        Public Property SpawnParameters As SpawnParameters

        Friend Property IsCloseOnSave As Boolean
        Friend Property IsResetOnSave As Boolean

#End Region

#Region "Exposed Fields"

        ''' <summary>
        ''' Screen is typed Object, so calls such as ActiveControl and SelectNextControl on it are
        ''' late-bound and resolved on DialogForm at run time.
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

        Friend Shadows ReadOnly Property Fields As Fields
            Get
                Return CType(_fields, Fields)
            End Get
        End Property

        ''' <summary>
        ''' Compares the active control's Name with the literal "CancelButton".
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

#End Region

#Region "Exposed Methods"

        ''' <summary>
        ''' The initialised and abort flags are cleared on every call. When the group permission is
        ''' AccessDenied, the method exits before any part object is built.
        ''' </summary>
        Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)

            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

            IsInitialised = False
            ClearAbortAndClose()

            DialogWidth = 320
            DialogHeight = 255

            ScreenName = "TaxAdvanceChildTaxCredit.Editor"
            ScreenTitle = "Advance Child Tax Credit"

            If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions") = PermissionType.AccessDenied Then
                AccessDenied("User has Access Denied permission for TDO Submissions Security Group")
                Exit Sub
            End If

            Try

                ' The Is Nothing guards make a repeat Initialise reuse the existing objects.
                ' Fields and DataBinder are created first, and the View, which builds the screen,
                ' is created last.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

            Catch scrEx As Common.Structures.ScreenDataException
                SetAbortAndClose(scrEx, , scrEx.ParameterText, scrEx.UserErrorMessage)

            Catch ex As Exception
                SetAbortAndClose(ex)

            Finally
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Applies the starting permissions to the amount, date, their labels, Save and Delete,
        ''' before RefreshState adds any state locks.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()

            With Fields
                .CreditAmtTextBox.ControlPermissions.ApplyPermissionType()
                .CreditAmtTextBox_Label.ControlPermissions.ApplyPermissionType()
                .CreditDateDatePicker.ControlPermissions.ApplyPermissionType()
                .CreditDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainDeleteButton.ControlPermissions.ApplyPermissionType()
            End With

        End Sub

        Public Overrides Sub ShowScreen()

            ' Events are suppressed only while the cached item is cleared, so change handlers do
            ' not fire during the reset.
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            WFSV.IsSuppressEvents = False

            Refresh()
            ' Pressing Enter in the dialog triggers the Save button.
            DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
            DataBinder.SetControlInitialValues()
            ' IsInitialised is set only after the first Refresh, so that first Refresh always
            ' reloads the controls.
            IsInitialised = True

        End Sub

        Public Overrides Sub Refresh()

            Try

                ' Example: on first show IsInitialised is False, so the controls reload. Later
                ' refreshes reload only when the binder is dirty or the cached screen data is
                ' invalid.
                If IsInitialised = False OrElse
                _dataBinder.IsDirty OrElse
                Not SCREENDATA.IsValid Then

                    _dataBinder.RefreshControls()
                End If

                IsContentShowing = True

                ' Button permissions are recomputed before RefreshState resets and applies the
                ' state locks.
                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Refresh)
                _businessLogic.RefreshState()
                SelectInitialControl()

                If Common.Helpers.RENNONOR.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If

            Catch scrEx As Common.Structures.ScreenDataException
                SetAbortAndClose(scrEx, , scrEx.ParameterText, scrEx.UserErrorMessage)

            Catch ex As Exception
                SetAbortAndClose(ex)


            Finally
                ' Unlike the other handlers, the critical error is shown here only when
                ' IsNotValidation is also true.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectInitialControl()

            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstControl()
            End If

        End Sub

        ''' <summary>
        ''' Each recursive call adds one to currentIndex, and once it passes limit (50 by default)
        ''' the search gives up and returns Nothing. Controls with TabStop False are skipped by
        ''' recursing, and the recursion always continues forward.
        ''' </summary>
        Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
            currentIndex += 1

            If currentIndex > limit Then Return Nothing

            Dim nextControl As Control = CType(
                                        Screen.GetNextControl(
                                                       ctl:=currentControl,
                                                       forward:=isForward
                                                   ), Control)

            If nextControl IsNot Nothing AndAlso nextControl.TabStop = False Then
                Return GetNextControl(nextControl, True, currentIndex, limit)
            Else
                Return nextControl
            End If

        End Function

        ''' <summary>
        ''' Moves focus among tab stops only, searching nested containers and wrapping past the last
        ''' control.
        ''' </summary>
        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)

            Screen.SelectNextControl(
                                ctl:=currentControl,
                                forward:=isForward,
                                tabStopOnly:=True,
                                nested:=True,
                                wrap:=True
                            )

        End Sub

        ''' <summary>
        ''' Starting from the form itself selects its first tab stop. A NonMaskedTextBox that gains
        ''' focus then has its selection reset.
        ''' </summary>
        Friend Sub SelectFirstControl()

            Screen.SelectNextControl(
                                ctl:=Screen,
                                forward:=True,
                                tabStopOnly:=True,
                                nested:=True,
                                wrap:=True
                            )

            If TypeOf Screen.ActiveControl Is TextBoxes.NonMaskedTextBox Then
                CType(Screen.ActiveControl, TextBoxes.NonMaskedTextBox).ResetSelection()
            End If

        End Sub

#End Region

    End Class

End Namespace
