' Sets up and drives an editor dialog for state filing identity details. Initialise checks the
' user's permission, then creates the fields, data binder, business logic, controller and view,
' each given a reference back to this configuration and reached later through its properties.
' ShowScreen must follow Initialise: it clears cached items, refreshes, wires the accept button,
' loads initial values and marks the screen initialised. Refresh rebinds controls only when
' needed, then updates permissions, state and focus. Failures in Initialise and Refresh go through
' SetAbortAndClose, and the main form is told of the critical error.
Namespace TaxReturn_StateFilingIdentity.Editor
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    Property SpawnParameters As SpawnParameters
    ''' <summary>
    ''' Friend, so other types in the same assembly can change the defaults: close after saving, no
    ''' reset.
    ''' </summary>
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

#Region " Events "


#End Region

    Public Overloads Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
        Me.SpawnParameters = spawnParameters
        ' Cleared so the next Refresh rebinds controls without first checking whether anything
        ' changed.
        Me.IsInitialised = False

        ' Clears any earlier abort, so a past failure doesn't trigger ScreenCriticalError in this
        ' call's Finally block.
        Me.ClearAbortAndClose()

        Me.DialogWidth = 320
        Me.DialogHeight = 487

        Me.ScreenName = "TaxReturn_StateFilingIdentity.Editor"
        Me.ScreenTitle = "State Filing Identity"

        ' Checked before the Try block, so a denied user leaves through Exit Sub with no
        ' collaborators built and no critical-error report.
        If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
            Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen", "Initialise")
            Exit Sub
        End If

        Try

            ' Each collaborator is created only when missing, so calling Initialise again reuses
            ' the existing instances.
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
            ' ScreenDataException carries parameter text and a user-facing message, which are
            ' passed on; the general handler below passes only the exception.
            Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , _
                                "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_StateFilingIdentity\TaxReturn_StateFilingIdentity.Editor\Configuration.vb", "Initialise")
        Catch ex As System.Exception
            Me.SetAbortAndClose(ex, , , , , _
                                "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_StateFilingIdentity\TaxReturn_StateFilingIdentity.Editor\Configuration.vb", "Initialise")
        Finally
            ' Runs after either catch, because both set the abort flag before this check.
            If Me.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(Me)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Every control and its label applies its own permission type, and so does the save button.
    ''' </summary>
    Public Overloads Overrides Sub ApplyInitialPermissions()

        With Me.Fields
            .IdentityExpiryDateDatePicker.ControlPermissions.ApplyPermissionType()
            .IdentityExpiryDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
            .IdentityIssueDateDatePicker.ControlPermissions.ApplyPermissionType()
            .IdentityIssueDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
            .IdentityIssuingUSStateIDComboBox.ControlPermissions.ApplyPermissionType()
            .IdentityIssuingUSStateIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .IdentityNoTextBox.ControlPermissions.ApplyPermissionType()
            .IdentityNoTextBox_Label.ControlPermissions.ApplyPermissionType()
            .IdentityTypeIDComboBox.ControlPermissions.ApplyPermissionType()
            .IdentityTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .SpouseIdentityExpiryDateDatePicker.ControlPermissions.ApplyPermissionType()
            .SpouseIdentityExpiryDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
            .SpouseIdentityIssueDateDatePicker.ControlPermissions.ApplyPermissionType()
            .SpouseIdentityIssueDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
            .SpouseIdentityIssuingUSStateIDComboBox.ControlPermissions.ApplyPermissionType()
            .SpouseIdentityIssuingUSStateIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .SpouseIdentityNoTextBox.ControlPermissions.ApplyPermissionType()
            .SpouseIdentityNoTextBox_Label.ControlPermissions.ApplyPermissionType()
            .SpouseIdentityTypeIDComboBox.ControlPermissions.ApplyPermissionType()
            .SpouseIdentityTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With

    End Sub

    Public Overloads Overrides Sub ShowScreen()
        ' Events are suppressed while the cached items are cleared, so these assignments don't run
        ' change handlers; suppression ends before Refresh.
        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
        SCREENDATA.CacheItem = Nothing
        SCREENDATA.IdentityIssuingUSStateIDComboBox_CACHEITEM =
            Nothing
        SCREENDATA.IdentityTypeIDComboBox_CACHEITEM =
            Nothing
        SCREENDATA.SpouseIdentityIssuingUSStateIDComboBox_CACHEITEM =
            Nothing
        SCREENDATA.SpouseIdentityTypeIDComboBox_CACHEITEM =
            Nothing
        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
        ' IsInitialised is still False here after Initialise, so this first Refresh always rebinds
        ' the controls.
        Me.Refresh()

        ' Pressing Enter in the dialog triggers the save button.
        Me.DialogForm.AcceptButton = Me.Fields.MainSaveButton.ButtonControl

        Me.DataBinder.SetControlInitialValues()
        ' Set last, so later Refresh calls rebind only when the binder is dirty or the data is
        ' invalid.
        Me.IsInitialised = True
    End Sub

    Public Overloads Overrides Sub Refresh()
        Try
            ' If the screen is initialised, the binder isn't dirty and the data is valid,
            ' rebinding is skipped and the shown values stay; if any one of these fails, every
            ' control is reloaded.
            If Me.IsInitialised = False OrElse Me._dataBinder.IsDirty OrElse SCREENDATA.IsValid() = False Then
                Me._dataBinder.RefreshControls()
            End If

            Me.IsContentShowing = True

            Me._businessLogic.Main_RefreshControlPermissions()

            Me._businessLogic.RefreshState()
            Me.SelectInitialControl()

            If TELRAREL.Common.Helpers.RENNONOR.IsRefreshMenuCount Then
                My.Forms.MainForm.RefreshMenuItems()
            End If

        Catch ex As TELRAREL.Common.Structures.ScreenDataException
            Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , _
                                "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_StateFilingIdentity\TaxReturn_StateFilingIdentity.Editor\Configuration.vb", "Refresh")
        Catch ex As System.Exception
            Me.SetAbortAndClose(ex, , , , , _
                                "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_StateFilingIdentity\TaxReturn_StateFilingIdentity.Editor\Configuration.vb", "Refresh")
        Finally
            ' Unlike Initialise, the main form is told of the error only when IsNotValidation is
            ' also true.
            If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then
                My.Forms.MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

    Public Overloads Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        GetScreenView = Me._view.CreateScreen()

    End Function

    Public Overloads Overrides Sub KeyDown(key As KeyEventArgs)
        Me._businessLogic.KeyDown(key)
    End Sub

    Public Overloads Overrides Sub SelectInitialControl()
        If Not Me.InitialControl Is Nothing Then
            Me.InitialControl.Focus()
            Me.InitialControl.Select()
        Else
            Me.SelectFirstControl()
        End If
    End Sub

    ''' <summary>
    ''' Steps through controls, skipping any whose TabStop is False, with each recursive hop adding
    ''' 1 to currentIndex. With the default limit of 50, the 51st call returns Nothing, so a long
    ''' run of non-tab-stop controls or a loop cannot recurse forever. Nothing is also returned when
    ''' the screen has no next control.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
        currentIndex += 1
        If currentIndex > limit Then Return Nothing

        Dim c As Control
        c = Me.Screen.GetNextControl(currentControl, isForward)
        If Not c Is Nothing AndAlso c.TabStop = False Then
            Return GetNextControl(c, True, currentIndex, limit)
        Else
            Return c
        End If
    End Function

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
        ' The flags ask for tab-stop controls only, include nested containers and wrap past the
        ' last control.
        Me.Screen.SelectNextControl(currentControl, isForward, True, True, True)
    End Sub

    Friend Sub SelectFirstControl()
        ' Starting from the screen itself selects its first tab-stop control.
        Me.Screen.SelectNextControl(Me.Screen, True, True, True, True)

        If TypeOf Me.Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
            DirectCast(Me.Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
        End If
    End Sub

    ''' <summary>
    ''' Typed Object, so calls made through it, such as GetNextControl and ActiveControl, are late
    ''' bound.
    ''' </summary>
    Friend ReadOnly Property Screen() As Object
        Get
            Return Me.DialogForm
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

    Friend ReadOnly Property Fields As Fields
        Get
            ' The backing field holds the base type, and this cast exposes this screen's own
            ' controls.
            Return DirectCast(Me._fields, Fields)
        End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            Return Me.Screen.ActiveControl.Name = "CancelButton"

        End Get
    End Property

End Class

End Namespace
