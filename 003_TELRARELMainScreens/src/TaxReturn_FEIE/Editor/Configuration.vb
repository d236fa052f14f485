' Configures and drives a dialog titled "Foreign Earned Income Exclusion", with yes/no and year
' combo boxes for the filer and for a spouse. Initialise checks the TDO Submissions permission and
' then builds the Fields, DataBinder, BusinessLogic, Controller and View helpers, each handed this
' object. ShowScreen clears cached combo items, calls Refresh, wires the save button and records
' initial values. Refresh rebinds controls only when needed and then hands permissions and state
' to BusinessLogic. Failures in Initialise or Refresh set the abort-and-close flag, and MainForm
' is told of a critical error.
Imports System.ComponentModel
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxReturn_FEIE.Editor
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    ''' <summary>
    ''' Defaults are that a save closes the dialog rather than resetting it for another entry.
    ''' </summary>
    Public Sub New()
        IsCloseOnSave = True
        IsResetOnSave = False
    End Sub

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    Public Property SpawnParameters As SpawnParameters

    Friend Property IsCloseOnSave As Boolean
    Friend Property IsResetOnSave As Boolean

    ''' <summary>
    ''' Declared without a type, so it is Object and members such as ActiveControl are resolved at
    ''' run time.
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
            ' _fields belongs to the base class and is cast to this screen's Fields, so it is
            ' Nothing until Initialise has run.
            Return CType(_fields, Fields)
        End Get
    End Property

    'ALWAYS Functions
    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            ' True when the focused control is the one named "CancelButton".
            Return Me.Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    ''' <summary>
    ''' IsInitialised is cleared first, so the next Refresh rebinds the controls. The permission
    ''' check exits before any helper object is built.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
        Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

        IsInitialised = False
        ClearAbortAndClose()
        DialogWidth = 330
        DialogHeight = 313
        ScreenName = "TaxReturn_FEIE.Editor"
        ScreenTitle = "Foreign Earned Income Exclusion"

        If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions") = PermissionType.AccessDenied Then
            AccessDenied($"User has Access Denied permission for TDO Submissions Security Group",
                         "You do not have permission to access to this screen")
            Exit Sub
        End If

        Try
            ' Each helper is created only if it is still Nothing, so a repeated Initialise reuses
            ' the existing objects. Fields is created first and View last.
            If _fields Is Nothing Then
                _fields = New Fields(Me) ' Load Fields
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
                _view = New View(Me) ' Load Views
            End If
        Catch eDataSource As ScreenDataException
            ' A ScreenDataException passes its parameter text and user-facing message on to the
            ' abort, and a generic exception passes only itself.
            SetAbortAndClose(eDataSource, eDataSource.Message, eDataSource.ParameterText, eDataSource.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            ' Runs whether or not an exception was caught, so any abort flag set during
            ' initialisation is reported.
            If IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

    Public Overrides Sub ApplyInitialPermissions()
        'Edit Controls below to determine the initial permissions
        With Fields
            .FEIEYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            .FEIEYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .SpouseFEIEYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            .SpouseFEIEYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()

            .FEIEYearComboBox.ControlPermissions.ApplyPermissionType()
            .FEIEYearComboBox_Label.ControlPermissions.ApplyPermissionType()
            .SpouseFEIEYearComboBox.ControlPermissions.ApplyPermissionType()
            .SpouseFEIEYearComboBox_Label.ControlPermissions.ApplyPermissionType()

            .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Overrides Sub ShowScreen()
        ' The cache items are cleared while events are suppressed, and suppression is lifted
        ' before Refresh so that later changes raise events again.
        WFSV.IsSuppressEvents = True
        SCREENDATA.CacheItem = Nothing
        SCREENDATA.FEIEYNAnswerIDComboBox_CACHEITEM = Nothing
        SCREENDATA.SpouseFEIEYNAnswerIDComboBox_CACHEITEM = Nothing

        SCREENDATA.FEIEYearComboBox_CACHEITEM = Nothing
        SCREENDATA.SpouseFEIEYearComboBox_CACHEITEM = Nothing

        WFSV.IsSuppressEvents = False

        'Edit Controls below to determine the initial values
        Refresh()

        ' Pressing Enter in the dialog triggers the save button.
        DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

        ' Runs after Refresh has filled the controls. IsInitialised becomes True only afterwards,
        ' so this first Refresh always rebinds.
        DataBinder.SetControlInitialValues()
        IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
        Try
            ' Controls are rebound on the first refresh, or when the binder is dirty or the screen
            ' data is invalid. For example, after ShowScreen a Refresh with a clean binder and
            ' valid data skips rebinding and keeps the current control values.
            If Not IsInitialised OrElse (DataBinder.IsDirty OrElse Not SCREENDATA.IsValid) Then
                DataBinder.RefreshControls()
            End If

            IsContentShowing = True
            BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.Block)

            BusinessLogic.RefreshState()

            SelectInitialControl()

            If RENNONOR.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If

        Catch eDataSource As ScreenDataException
            SetAbortAndClose(eDataSource, eDataSource.Message, eDataSource.ParameterText, eDataSource.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            ' Unlike Initialise, an abort here is reported only when IsNotValidation also holds.
            If IsAbortAndClose AndAlso IsNotValidation Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
        Return _view.CreateScreen
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
        BusinessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectInitialControl()
        'This should not be changed
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstControl()
        End If
    End Sub

    ''' <summary>
    ''' Walks the tab order and skips controls whose TabStop is False, calling itself for each
    ''' skipped control. currentIndex is raised by one on each call, so with the default limit of 50
    ''' the walk gives up and returns Nothing on its 51st call. Later steps always pass True for the
    ''' direction.
    ''' </summary>
    Friend Overloads Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
        currentIndex += 1
        If currentIndex > limit Then
            Return Nothing
        Else
            Dim nextControl As Control = Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
            If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
                Return GetNextControl(nextControl, True, currentIndex, limit)
            Else
                Return nextControl
            End If
        End If
    End Function

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
        ' Wraps around at the end of the tab order and considers only tab-stop controls, including
        ' nested ones.
        Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
        ' Starting from the form itself selects the first tab-stop control.
        Me.Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

        ' If that control is a NonMaskedTextBox, its text selection is reset.
        If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
            CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
        End If
    End Sub
End Class
End Namespace
