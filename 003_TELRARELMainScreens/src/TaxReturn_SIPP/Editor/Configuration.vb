' Configures the SIPP tax-return editor dialog and owns the parts that run it. Initialise checks
' the TDO Submissions permission, then creates Fields, DataBinder, BusinessLogic, Controller and
' View once, each given this configuration. ShowScreen clears cached screen data with events
' suppressed, refreshes, makes Enter trigger save, and marks the screen initialised. Refresh
' reloads the controls when needed, then has BusinessLogic recompute permissions and state and
' selects the first control. Key presses go to BusinessLogic, and the focus helpers walk the
' dialog's tab order.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Layout.Panels
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxReturn_SIPP.Editor

    Public Class Configuration
        Inherits Base.Configuration

#Region "Declarations"

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        ''' <summary>
        ''' Shadows the base property with this screen's own SpawnParameters type; Initialise sets
        ''' it, and a save without close can overwrite its TaxReturnID.
        ''' </summary>
        Public Shadows Property SpawnParameters As SpawnParameters

        ''' <summary>
        ''' With these defaults a successful save closes the dialog; BusinessLogic reads both flags
        ''' after saving.
        ''' </summary>
        Friend Property IsCloseOnSave As Boolean = True
        Friend Property IsResetOnSave As Boolean = False

#End Region

#Region " - Constructors - "

#End Region

#Region " - Accessors - "

        ''' <summary>
        ''' Typed as Object, so ActiveControl, GetNextControl and SelectNextControl called on it are
        ''' bound at run time.
        ''' </summary>
        Friend ReadOnly Property Screen() As Object
            Get
                Return Me.DialogForm
            End Get
        End Property

        Friend ReadOnly Property BusinessLogic() As BusinessLogic
            Get
                Return _businessLogic
            End Get
        End Property

        Friend ReadOnly Property DataBinder() As DataBinder
            Get
                Return _dataBinder
            End Get
        End Property

        Friend Shadows ReadOnly Property Fields() As Fields
            Get
                Return CType(_fields, Fields)
            End Get
        End Property

        Friend ReadOnly Property IsCancelButtonActive() As Boolean
            Get
                Return (Me.Screen.ActiveControl.Name = "CancelButton")
            End Get
        End Property

#End Region

#Region " - Initialise -"

        Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
            ' Clears the initialised and abort flags so a repeated Initialise starts clean; the
            ' dialog is 620 by 371.
            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
            Me.IsInitialised = False
            Me.ClearAbortAndClose()
            Me.DialogWidth = 620
            Me.DialogHeight = 371
            Me.ScreenName = "TaxReturn_SIPP.Editor"
            Me.ScreenTitle = "SIPP"

            'Permission Check
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = Security.PermissionType.AccessDenied Then
                Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"),
                                "You do not have permission to access to this screen")
                Return
            End If

            Try

                ' Each part is created only when missing, so repeated Initialise calls keep the
                ' existing instances.
                If _fields Is Nothing Then _fields = New Fields(Me)

                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)

                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)

                If _controller Is Nothing Then _controller = New Controller(Me)

                If _view Is Nothing Then _view = New View(Me)

            Catch se As ScreenDataException
                Me.SetAbortAndClose(se, se.Message, se.ParameterText, se.UserErrorMessage)
            Catch ex As Exception
                Me.SetAbortAndClose(ex)
            Finally
                If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        Public Overrides Sub ApplyInitialPermissions()
            With Me.Fields

                'Enable/Disable fields by setting IsPermittable in the properties window.
                'Further security can be implemented in <Screen>.BusinessLogic.Main_RefreshControlPermissions()

                .SIPPNotesTextBox.ControlPermissions.ApplyPermissionType()
                .SIPPNotesTextBox_Label.ControlPermissions.ApplyPermissionType()

                .SIPPYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .SIPPYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()

                .MainSaveButton.ControlPermissions.ApplyPermissionType()

            End With
        End Sub

        Public Overrides Sub ShowScreen()

            ' The two cache items are cleared with events suppressed; the Refresh below then
            ' reloads the controls because IsInitialised is still False.
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            SCREENDATA.SIPPYNAnswerIDComboBox_CACHEITEM = Nothing
            WFSV.IsSuppressEvents = False

            Me.Refresh()
            ' Pressing Enter on the dialog triggers the save button.
            Me.DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

            Me.DataBinder.SetControlInitialValues()

            ' Set last, so the Refresh above took its reload branch.
            Me.IsInitialised = True

        End Sub

#End Region

#Region " - Refresh -"

        Public Overrides Sub Refresh()

            Try

                ' Reloads when the screen isn't initialised, when the binder is dirty, or when
                ' screen data isn't valid; otherwise the controls keep their values.
                If (Not IsInitialised) OrElse _dataBinder.IsDirty OrElse (Not SCREENDATA.IsValid()) Then
                    _dataBinder.RefreshControls()
                End If

                Me.IsContentShowing = True

                ' Permissions come before state, so the save button's modal permission from the
                ' dirty flag is already set when RefreshState applies its state permissions.
                _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.State)

                _businessLogic.RefreshState()

                Me.SelectInitialControl()

                If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

            Catch se As ScreenDataException
                Me.SetAbortAndClose(se, se.Message, se.ParameterText, se.UserErrorMessage)
            Catch ex As Exception
                Me.SetAbortAndClose(ex)
            Finally
                ' Escalates only when the abort flag is set and IsNotValidation is also true.
                If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

#End Region

#Region " - Get View -"

        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen()
        End Function

#End Region

#Region " - Key -"

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

#End Region

#Region " - Select Control -"

        Public Overrides Sub SelectInitialControl()
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstControl()
            End If
        End Sub

        ''' <summary>
        ''' Each recursive call counts one step, and past the limit (default 50) it returns Nothing,
        ''' which stops a walk through many controls without TabStop. A control found with TabStop
        ''' False is skipped by stepping forward from it.
        ''' </summary>
        Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
            currentIndex += 1
            If currentIndex > limit Then
                Return Nothing
            Else
                Dim retVal As Control = Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
                If retVal IsNot Nothing AndAlso (Not retVal.TabStop) Then
                    Return GetNextControl(retVal, True, currentIndex, limit)
                Else
                    Return retVal
                End If
            End If
        End Function

        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            ' Wrap is on, so moving forward from the last tab stop returns to the first.
            Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstControl()
            ' Starting from the form itself selects its first tab stop; if that is a
            ' NonMaskedTextBox, its selection is then reset.
            Me.Screen.SelectNextControl(ctl:=Me.Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

            If TypeOf Me.Screen.ActiveControl Is NonMaskedTextBox Then
                DirectCast(Me.Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
            End If
        End Sub

#End Region

    End Class

End Namespace
