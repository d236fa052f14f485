#Region "Imports"

Imports RalnoRo.WinForms.Base

Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Imports TELRAREL.Common.Helpers

#End Region

Namespace TaxReturn_HSAContribution.Editor
    ''' <summary>
    ''' Owns the pieces of the HSA contribution editor: fields, data binder, business logic,
    ''' controller and view. Initialise creates them, and ShowScreen and Refresh run them.
    ''' </summary>
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

#Region "Variables"

        Private _view As View
        Private _dataBinder As DataBinder

        Private _businessLogic As BusinessLogic
        Private _controller As Controller

#End Region


#Region "SpawnParameters"

        Public Property SpawnParameters As SpawnParameters

#End Region

#Region "Constructor"

        Public Sub New()
            MyBase.New()

            ' by default, when the Save button is clicked, the screen is closed
            Me.IsCloseOnSave = True
            Me.IsResetOnSave = False

        End Sub

#End Region

#Region "State"

        Friend Property IsCloseOnSave As Boolean
        Friend Property IsResetOnSave As Boolean

        Friend ReadOnly Property Screen() As Object
            Get
                Return DirectCast(Me.DialogForm, Object)
            End Get
        End Property

        Friend ReadOnly Property BusinessLogic() As BusinessLogic
            Get
                Return Me._businessLogic
            End Get
        End Property

        Friend ReadOnly Property DataBinder() As DataBinder
            Get
                Return Me._dataBinder
            End Get
        End Property

        Friend ReadOnly Property Fields() As Fields
            Get
                Return DirectCast(Me._fields, Fields)
            End Get
        End Property

#End Region

#Region "Dynamic Calculated Properties"

        Friend ReadOnly Property IsCancelButtonActive() As Boolean
            Get
                ' Screen is typed Object, so this call is resolved at run time. It is True only
                ' when the focused control's Name is exactly "CancelButton".
                Return Me.Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

#End Region


#Region "Initialise"

        Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

            ' This cast is outside the Try, so passing a different ISpawnParameters type throws to
            ' the caller instead of aborting the screen.
            Me.SpawnParameters = DirectCast(spawnParameters, Screens.TaxReturn_HSAContribution.Editor.SpawnParameters)

            ' Cleared so that the first Refresh resets the fields and loads them from the spawn
            ' parameters.
            Me.IsInitialised = False

            ' Clears any abort left from an earlier run, so the Finally below reports only
            ' failures from this call.
            Me.ClearAbortAndClose()

            Me.DialogWidth = 620
            Me.DialogHeight = 284

            Me.ScreenName = "TaxReturn_HSAContribution.Editor"
            Me.ScreenTitle = "Health Savings Account Contributions"

            ' Permission is checked before any screen objects are built, so a denied user leaves
            ' them all unset.
            Dim Security As PermissionType = WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False)
            If Security = PermissionType.AccessDenied Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen", "Initialise")
                Exit Sub
            End If

            Try

                ' Order matters. Fields must exist before the others, which read config.Fields.
                ' BusinessLogic must exist before Controller, whose handlers point at it. The
                ' Nothing checks make a repeat Initialise reuse the objects, so handlers are not
                ' attached twice.
                If Me._fields Is Nothing Then
                    Me._fields = New Fields(Me)
                End If

                If Me._dataBinder Is Nothing Then
                    Me._dataBinder = New DataBinder(Me)
                End If

                If Me._businessLogic Is Nothing Then
                    Me._businessLogic = New BusinessLogic(Me)
                End If

                If Me._controller Is Nothing Then
                    Me._controller = New Controller(Me)
                End If

                If Me._view Is Nothing Then
                    Me._view = New View(Me)
                End If

            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                Me.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                ' Any caught failure here is reported as critical. Refresh also requires
                ' IsNotValidation.
                If Me.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

#End Region

#Region "ApplyInitialPermissions"

        Public Overrides Sub ApplyInitialPermissions()

            With Me.Fields
                .HSAContributionAmtTextBox.ControlPermissions.ApplyPermissionType()
                .HSAContributionAmtTextBox_Label.ControlPermissions.ApplyPermissionType()
                .HSAContributionYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .HSAContributionYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .HSACoverageTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .HSACoverageTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

#End Region


#Region "ShowScreen"

        Public Overrides Sub ShowScreen()

            ' Events are suppressed while the cached data is cleared, so change handlers do not
            ' run against it. Clearing the cache makes the next Refresh load fresh data.
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            SCREENDATA.HSAContributionYNAnswerIDComboBox_CACHEITEM = Nothing
            SCREENDATA.HSACoverageTypeIDComboBox_CACHEITEM = Nothing
            WFSV.IsSuppressEvents = False

            ' Runs while IsInitialised is still False, so RefreshControls resets the fields and
            ' loads them.
            Me.Refresh()

            ' Pressing Enter in the dialog triggers Save.
            DirectCast(Me.DialogForm, Form).AcceptButton = Me.Fields.MainSaveButton.ButtonControl

            Me.DataBinder.SetControlInitialValues()

            ' From here on, Refresh reloads controls only when they are dirty or the screen data
            ' is invalid.
            Me.IsInitialised = True

        End Sub

#End Region

#Region "Refresh"

        ''' <summary>
        ''' Default implmentation - to be overridden if necessary 
        ''' </summary>
        Public Overrides Sub Refresh()
            Try
                ' On first display, after unsaved changes, or when the cached data is invalid, the
                ' controls are reloaded from the data layer.
                If Not Me.IsInitialised OrElse Me._dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
                    Me._dataBinder.RefreshControls()
                End If

                Me.IsContentShowing = True

                Me._businessLogic.Main_RefreshControlPermissions(UserInteractionType.Refresh, Nothing)

                Me._businessLogic.RefreshState()

                Me.SelectInitialControl()

                If RENNONOR.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If

            Catch ex As TELRAREL.Common.Structures.ScreenDataException
                Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                Me.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                ' Validation failures are left to the message already shown and are not escalated
                ' as critical errors.
                If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

#End Region

#Region "Screen Methods"

        Public Overrides Function GetScreenView() As LayoutPanel
            Return Me._view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
            Me._businessLogic.KeyDown(key)
        End Sub

        ''' <summary>
        ''' InitialControl takes priority; without it, focus goes to the first tab stop.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()

            ' the Screen (DialogForm) will Focus on the InitialControl if the DialogWindow is used;
            ' to use this in the DocumentWindow, you will manually need to set the input focus

            If Me.InitialControl IsNot Nothing Then
                Me.InitialControl.Focus()
                Me.InitialControl.Select()
            Else
                Me.SelectFirstControl()
            End If

        End Sub

        ''' <summary>
        ''' Walks the tab order, skipping controls with TabStop False. currentIndex counts the steps
        ''' taken, and after limit steps (50 by default) it returns Nothing, so a form without a
        ''' tab-stop control cannot recurse forever.
        ''' </summary>
        Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

            currentIndex = currentIndex + 1
            If currentIndex > limit Then
                Return Nothing
            End If

            GetNextControl = Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
            If (GetNextControl IsNot Nothing) AndAlso (Not GetNextControl.TabStop) Then
                GetNextControl = GetNextControl(GetNextControl, True, currentIndex, limit)
            End If

        End Function

        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)

            ' https://msdn.microsoft.com/en-us/library/system.windows.forms.containercontrol.selectnextcontrol(v=vs.110).aspx

            ' When a control calls SelectNextControl, the current active control is first deactivated and the turn passes to the control located above or below the active 
            ' control based in the order indicated by the TabIndex, which must be set to a non-negative value for the other control. If no controls have the specified TabIndex, 
            ' the first control that satisfies the other criteria is used. A control with a TabIndex equal to -1 is eligible to be activated only through SelectNextControl, 
            ' not by the user clicking with the mouse or pressing keys on the keyboard. Disabled controls do not receive the focus.
            ' There are three additional criteria for being eligible to receive the focus using SelectNextControl. The TabStop, CanSelect, and Visible properties must be set to true for the control to be eligible. 
            ' If all these properties are set to true, but the control does not actually receive the focus,  
            ' Windows may have assigned the focus to another sibling control or parent control in its place based on these rules.

            Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

        End Sub

        Friend Sub SelectFirstControl()
            Me.Screen.SelectNextControl(ctl:=Me.Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

            ' When the first tab stop is a NonMaskedTextBox, its selection is reset after it takes
            ' focus.
            If TypeOf (Me.Screen.ActiveControl) Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
                DirectCast(Me.Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
            End If
        End Sub

#End Region

    End Class

End Namespace
