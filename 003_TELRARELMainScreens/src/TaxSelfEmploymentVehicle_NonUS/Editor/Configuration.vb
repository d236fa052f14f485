' Sets up and drives the Non-US self-employment vehicle editor screen. Initialise checks the "TDO
' Submissions" permission, then builds Fields, DataBinder, BusinessLogic, Controller and View in
' that order; Controller's constructor reads Fields and BusinessLogic, so both must exist before
' it runs. ShowScreen clears the cached screen data and calls Refresh, which loads the controls.
' It then makes the save button the accept button, records initial values and only then marks the
' screen initialised. Errors in Initialise or Refresh go through SetAbortAndClose, and an abort is
' reported to MainForm as a critical screen error.
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxSelfEmploymentVehicle_NonUS.Editor
Public Class Configuration

    Inherits RalnoRo.WinForms.Base.Configuration

#Region "Fields"

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

#End Region ' Fields

#Region "Properties"

    ''' <summary>
    ''' Set from the argument to Initialise. DataBinder reads TaxSelfEmploymentVehicleID,
    ''' TaxReturnID and TaxSelfEmploymentID from it on the first load.
    ''' </summary>
    Public Property SpawnParameters As SpawnParameters

    Friend Property IsCloseOnSave As Boolean = True

    Friend Property IsResetOnSave As Boolean = False

    ''' <summary>
    ''' Returns DialogForm typed as Object, so ActiveControl, GetNextControl and SelectNextControl
    ''' are resolved on it at run time.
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
            Return _fields
        End Get
    End Property

    'Note: Only use Now and apply carefully
    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            ' True only when the focused control's Name is exactly "CancelButton".
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

#End Region ' Properties

#Region "Initialisation"

    Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
        ' The cast sits before the Try, so spawn parameters of any other type throw straight out
        ' of Initialise.
        Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

        ' Clearing IsInitialised makes the next Refresh reload every control and take its values
        ' from the spawn parameters again.
        IsInitialised = False
        ClearAbortAndClose()
        DialogWidth = 620
        DialogHeight = 371
        ScreenName = "TaxSelfEmploymentVehicle_NonUS.Editor"
        ScreenTitle = "Non-US Self-Employment Vehicle"

        ' The permission check comes before any helper is built. On Access Denied, Initialise
        ' returns with Fields, DataBinder and the rest left uncreated.
        If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = PermissionType.AccessDenied Then
            AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen", "Initialise")
            Return
        End If

        Try
            ' Each helper is created only when missing, so a repeated Initialise reuses the
            ' existing instances and their event wiring.
            If _fields Is Nothing Then
                _fields = New Fields(Me)
            End If
            If _dataBinder Is Nothing Then
                _dataBinder = New DataBinder(Me)
            End If
            If _businessLogic Is Nothing Then
                _businessLogic = New BusinessLogic(Me)
            End If
            If _controller Is Nothing Then
                _controller = New Controller(Me)
            End If
            If _view Is Nothing Then
                _view = New View(Me)
            End If
        Catch e As ScreenDataException
            ' A ScreenDataException supplies its own message, parameter text and user message; the
            ' general catch below passes Nothing for all three.
            SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxSelfEmploymentVehicle_NonUS\TaxSelfEmploymentVehicle_NonUS.Editor\Configuration.vb", "Initialise")
        Catch ex As Exception
            SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxSelfEmploymentVehicle_NonUS\TaxSelfEmploymentVehicle_NonUS.Editor\Configuration.vb", "Initialise")
        Finally
            ' The abort flag was cleared at the start of Initialise, so this reports only failures
            ' raised inside this Try.
            If IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Applies the permission type to each editable control, its label, and the save and delete
    ''' buttons; MainCancelButton is not included.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

        With Fields
            .BusinessMileageCountTextBox.ControlPermissions.ApplyPermissionType()
            .BusinessMileageCountTextBox_Label.ControlPermissions.ApplyPermissionType()
            .CarServiceDateDatePicker.ControlPermissions.ApplyPermissionType()
            .CarServiceDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
            .CommutingMileageCountTextBox.ControlPermissions.ApplyPermissionType()
            .CommutingMileageCountTextBox_Label.ControlPermissions.ApplyPermissionType()
            .PersonalMileageCountTextBox.ControlPermissions.ApplyPermissionType()
            .PersonalMileageCountTextBox_Label.ControlPermissions.ApplyPermissionType()
            .VehicleNameTextBox.ControlPermissions.ApplyPermissionType()
            .VehicleNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .TaxSelfEmploymentIDComboBox.ControlPermissions.ApplyPermissionType()
            .TaxSelfEmploymentIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
            .MainDeleteButton.ControlPermissions.ApplyPermissionType()

        End With


    End Sub

    Public Overrides Sub ShowScreen()
        ' Events are suppressed while both caches are cleared, so change handlers do not react to
        ' the reset.
        WFSV.IsSuppressEvents = True
        SCREENDATA.CacheItem = Nothing
        SCREENDATA.TaxSelfEmploymentIDComboBox_CACHEITEM = Nothing
        WFSV.IsSuppressEvents = False

        ' IsInitialised is still False here, so Refresh always reloads the controls and the
        ' DataBinder takes the spawn parameter values.
        Refresh()

        ' Pressing Enter on the form triggers the save button.
        CType(DialogForm, Form).AcceptButton = Fields.MainSaveButton.ButtonControl


        ' Runs after the load, so the captured initial values are the loaded ones.
        DataBinder.SetControlInitialValues()

        IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()
        Try
            ' Reloads when the screen is not yet initialised, when the DataBinder is dirty
            ' (unsaved edits are replaced by a fresh load) or when SCREENDATA is not valid.
            ' Otherwise the current control values are kept.
            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
                _dataBinder.RefreshControls()
            End If
            IsContentShowing = True
            _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Full, Nothing)
            _businessLogic.RefreshState()
            SelectInitialControl()
            If RENNONOR.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If
        Catch e As ScreenDataException
            SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxSelfEmploymentVehicle_NonUS\TaxSelfEmploymentVehicle_NonUS.Editor\Configuration.vb", "Refresh")
        Catch ex As Exception
            SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxSelfEmploymentVehicle_NonUS\TaxSelfEmploymentVehicle_NonUS.Editor\Configuration.vb", "Refresh")
        Finally
            ' Unlike Initialise, a critical error is raised only when the abort is not a
            ' validation failure.
            If IsAbortAndClose AndAlso IsNotValidation Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

#End Region ' Initialisation

#Region "Layout"

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen()
    End Function

#End Region ' Layout

#Region "Events"

    Public Overrides Sub KeyDown(key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

#End Region ' Events

#Region "Focus"

    Public Overrides Sub SelectInitialControl()
        If InitialControl IsNot Nothing Then
            ' Sets focus before selecting, in that order.
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstControl()
        End If
    End Sub

    Friend Function GetNextControl(
        ByVal currentControl As Control,
        ByVal isForward As Boolean,
        Optional ByVal currentIndex As Integer = 0,
        Optional limit As Integer = 50) As Control


        ' Each recursive step adds one to currentIndex. The first call makes it 1, so with the
        ' default limit of 50 at most 50 controls are examined before Nothing is returned.
        currentIndex += 1
        If currentIndex > limit Then
            Return Nothing
        End If

        Dim ctrl = CType(Screen.GetNextControl(currentControl, isForward), Control)
        ' Returns Nothing at the end of the tab order, or the first control that is a tab stop.
        ' Controls with TabStop False are skipped by recursing from them.
        If ctrl Is Nothing OrElse ctrl.TabStop Then
            Return ctrl
        End If

        Return GetNextControl(ctrl, isForward, currentIndex, limit)

    End Function

    Friend Sub SelectNextControl(
        ByVal currentControl As Control,
        ByVal isForward As Boolean)

        ' The arguments ask for the next or previous control in tab order, tab stops only,
        ' including nested controls, wrapping at the end.
        Screen.SelectNextControl(currentControl, isForward, True, True, True)

    End Sub

    Friend Sub SelectFirstControl()
        'assume that parent of panels is the form itself

        Screen.SelectNextControl(Screen, True, True, True, True)

        ' Once the first tab stop is selected, a NonMaskedTextBox has its text selection reset.
        If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
            CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
        End If

    End Sub

#End Region ' Focus

End Class
End Namespace
