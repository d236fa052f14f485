' Drives a dialog for editing the last tax filing year of one tax return. Initialise checks the
' user's "TDO Submissions" permission and then builds Fields, DataBinder, BusinessLogic,
' Controller and View, each only once. ShowScreen clears the cached screen data and calls Refresh
' before marking the screen initialised, so the first Refresh always reloads through DataBinder.
' Refresh then has BusinessLogic refresh permissions and state and places focus. Any failure goes
' through SetAbortAndClose and is reported with MainForm.ScreenCriticalError.
Imports RalnoRo.DAL.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Events
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.TDE
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

#Disable Warning IDE1006 ' Naming Styles

Namespace TaxReturn_LastTaxFileYear.Editor
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    ''' <summary>
    ''' Each collaborator is created only when still Nothing, so a repeated Initialise reuses the
    ''' existing objects.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Public Property SpawnParameters As SpawnParameters

    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

    ''' <summary>
    ''' Declared without a type, so it returns Object and members used on it, such as ActiveControl
    ''' and SelectNextControl, are resolved at run time.
    ''' </summary>
    Friend ReadOnly Property Screen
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

    ''' <summary>
    ''' Compares by control name, so it is True only when the focused control is named exactly
    ''' "CancelButton".
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    Public Overrides Sub Initialise(parameters As ISpawnParameters)

        ' The cast is outside the Try, so a parameter object of another type raises an exception
        ' to the caller instead of going through SetAbortAndClose.
        Me.SpawnParameters = CType(parameters, SpawnParameters)

        ' Resets the state so a re-run starts uninitialised and with no pending abort.
        IsInitialised = False
        ClearAbortAndClose()

        DialogWidth = 620
        DialogHeight = 400

        ScreenName = "TaxReturn_LastTaxFileYear.Editor"
        ScreenTitle = "Last Tax Return"

        ' The permission check runs before any collaborator is built, so a denied user leaves all
        ' of them Nothing.
        If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = PermissionType.AccessDenied Then
            AccessDenied($"User has Access Denied permission for TDO Submissions Security Group", $"You do not have permission to access to this screen", "Initialise")
            Exit Sub
        End If

        ' Fields must exist before Controller, and so must BusinessLogic, because the Controller
        ' constructor attaches Fields control events to BusinessLogic handlers.
        Try

            If _fields Is Nothing Then _fields = New Fields(Me)

            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)

            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)

            If _controller Is Nothing Then _controller = New Controller(Me)

            If _view Is Nothing Then _view = New View(Me)

        Catch ex As ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            ' Runs after either catch and reports the critical error whenever an abort was
            ' flagged.
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try

    End Sub

    ''' <summary>
    ''' Applies each input control's permission together with its label's, so a label follows its
    ''' control.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
        With Fields
            .LastTaxFileYearTextTextBox.ControlPermissions.ApplyPermissionType()
            .LastTaxFileYearTextTextBox_Label.ControlPermissions.ApplyPermissionType()
            .LastTaxFileYearTypeIDComboBox.ControlPermissions.ApplyPermissionType()
            .LastTaxFileYearTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .TaxFileByIDComboBox.ControlPermissions.ApplyPermissionType()
            .TaxFileByIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Overrides Sub ShowScreen()

        ' Event suppression keeps change handlers from firing while the cached items are cleared.
        WFSV.IsSuppressEvents = True

        SCREENDATA.CacheItem = Nothing
        SCREENDATA.LastTaxFileYearTypeIDComboBox_CACHEITEM = Nothing
        SCREENDATA.TaxFileByIDComboBox_CACHEITEM = Nothing

        WFSV.IsSuppressEvents = False

        ' IsInitialised is still False here, so Refresh always calls RefreshControls, which resets
        ' the fields and takes TaxReturnID from SpawnParameters.
        Refresh()

        ' Pressing Enter in the dialog triggers the save button.
        DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
        DataBinder.SetControlInitialValues()

        IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()

        Try

            ' Later refreshes reload only when edits are pending or the cached screen data is not
            ' valid.
            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
                _dataBinder.RefreshControls()
            End If

            IsContentShowing = True

            _businessLogic.Main_RefreshControlPermissions()

            _businessLogic.RefreshState()

            SelectInitialControl()

            If RENNONOR.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If

        Catch ex As ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            ' Unlike Initialise, the critical error is raised only when the abort is also not a
            ' validation failure.
            If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
        End Try

    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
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
    ''' Skips controls whose TabStop is False by recursing from each skipped control. currentIndex
    ''' counts the attempts, so with the default limit of 50 the 51st call returns Nothing. A
    ''' Nothing from the form is returned as is.
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control

        currentIndex += 1
        If currentIndex > limit Then Return Nothing

        Dim ctl = CType(Screen.GetNextControl(currentControl, isForward), Control)
        If ctl Is Nothing OrElse ctl.TabStop Then
            Return ctl
        Else
            Return GetNextControl(ctl, True, currentIndex, limit)
        End If

    End Function

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
        ' The flags limit selection to tab stops, include nested controls and wrap around at the
        ' end.
        Screen.SelectNextControl(currentControl, isForward, True, True, True)
    End Sub

    Friend Sub SelectFirstControl()

        ' Starting from the form itself selects its first tab-stop control, and any text selection
        ' in a NonMaskedTextBox is then reset.
        Screen.SelectNextControl(Screen, True, True, True, True)

        If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then
            CType(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
        End If

    End Sub

End Class
End Namespace
#Enable Warning IDE1006 ' Naming Styles
