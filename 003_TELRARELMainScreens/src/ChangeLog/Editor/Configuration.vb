' Runs an editor dialog for one change-log record. Initialise checks the user's permission for the
' "TDO Submissions" group, then builds the Fields, DataBinder, BusinessLogic, Controller and View
' helpers, each given this configuration so they reach one another through its properties.
' ShowScreen calls Refresh, which reloads controls through the DataBinder when needed and then
' applies the traffic light. Errors in Initialise and Refresh go to SetAbortAndClose, and the main
' form is told of a critical error whenever the abort flag ends up set.
Imports TELRAREL.Common.Constants
Imports TELRAREL.Common.DAL.Enums
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main.Common

Imports RalnoRo.WinForms.Common
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common

Namespace ChangeLog.Editor
Public Class Configuration
  Inherits RalnoRo.WinForms.Base.Configuration


    ''' <summary>
    ''' Each helper is created only when still Nothing, so a repeated Initialise reuses the existing
    ''' instances.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    Public Property SpawnParameters As SpawnParameters

    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

    ''' <summary>
    ''' Typed as Object, so ActiveControl, GetNextControl and SelectNextControl called on it are
    ''' resolved at run time.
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
            ' Casts the base class's field holder to this screen's Fields type; it is Nothing
            ' until Initialise creates it.
            Return CType(_fields, Fields)
        End Get
    End Property

    ''' <summary>
    ''' Compares the focused control's name, so it needs the dialog to have an active control.
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

        ' Sits outside the Try, so spawn parameters of another type raise InvalidCastException
        ' straight to the caller.
        Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
        ' Cleared so the next Refresh reloads controls and RefreshControls resets every field and
        ' takes the ID from the spawn parameters again.
        IsInitialised = False

        ClearAbortAndClose()

        DialogWidth = 620
        DialogHeight = 632

        ScreenName = "ChangeLog.Editor"
        ScreenTitle = "TDO Change Log"

        ' Checked before any helper is built; on denial the method exits and the screen has no new
        ' components.
        If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
            AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen", "Initialise")
            Exit Sub
        End If

        Try

            ' Order matters: the Controller constructor reads Fields.MainCancelButton and
            ' BusinessLogic, so both must already exist when it runs.
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)
        Catch dex As ScreenDataException
            ' A ScreenDataException passes on its parameter text and user message, while other
            ' exceptions pass Nothing for these.
            SetAbortAndClose(dex, dex.Message, dex.ParameterText, dex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ChangeLog\ChangeLog.Editor\Configuration.vb", "Initialise")
        Catch ex As Exception
            SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ChangeLog\ChangeLog.Editor\Configuration.vb", "Initialise")
        Finally
            ' The Finally runs on success too, but reports only when the abort flag is set.
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try
    End Sub


    ''' <summary>
    ''' Applies permissions to each text box and its label; a new field control needs a matching
    ''' pair of lines here.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
        With Fields
            .AddedTextTextBox.ControlPermissions.ApplyPermissionType()
            .AddedTextTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ChangeLogTypeNameTextBox.ControlPermissions.ApplyPermissionType()
            .ChangeLogTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ChangeTextTextBox.ControlPermissions.ApplyPermissionType()
            .ChangeTextTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ItemNameTextBox.ControlPermissions.ApplyPermissionType()
            .ItemNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ItemTypeNameTextBox.ControlPermissions.ApplyPermissionType()
            .ItemTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ParentItemNameTextBox.ControlPermissions.ApplyPermissionType()
            .ParentItemNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Overrides Sub ShowScreen()

        ' Suppresses events while controls are filled; RefreshControls sets suppression off again
        ' when it finishes.
        WFSV.IsSuppressEvents = True

        Refresh()

        Me.DataBinder.SetControlInitialValues()

        ' Set only after the first Refresh, so that Refresh always reloads the controls.
        IsInitialised = True
        WFSV.IsSuppressEvents = False
    End Sub

    Public Overrides Sub Refresh()

        Try
            ' Reloads on first showing, when the binder is dirty or when the screen data is
            ' invalid. A clean, valid, initialised screen keeps its current values but is still
            ' refocused and has its traffic light reapplied.
            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
                _dataBinder.RefreshControls()
            End If

            IsContentShowing = True
            SelectInitialControl()
            _businessLogic.ApplyTrafficLight()

            If TELRAREL.Common.Helpers.RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
        Catch dex As ScreenDataException
            SetAbortAndClose(dex, dex.Message, dex.ParameterText, dex.UserErrorMessage, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ChangeLog\ChangeLog.Editor\Configuration.vb", "Refresh")
        Catch ex As Exception
            SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ChangeLog\ChangeLog.Editor\Configuration.vb", "Refresh")
        Finally
            ' Unlike Initialise, a critical error is raised only when IsNotValidation is also
            ' true.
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

        ' Does nothing when no initial control is set.
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        End If

    End Sub

    ''' <summary>
    ''' Returns the next control that is a tab stop, skipping the others by recursion. Each call
    ''' raises currentIndex by one, so starting from 0 the call that reaches 51 returns Nothing,
    ''' which bounds the search at 50 lookups. It also returns Nothing when the form reports no next
    ''' control.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

        currentIndex += 1
        If currentIndex > limit Then Return Nothing

        Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
        If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
            ' Recursive steps pass isForward as True, so after the first lookup the search moves
            ' forward.
            Return GetNextControl(currentControl:=nextControl, isForward:=True, currentIndex:=currentIndex, limit:=limit)
        Else
            Return nextControl
        End If
    End Function

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
        ' Hands the move to the form, limited to tab stops, searching nested containers and
        ' wrapping at the end.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

End Class
End Namespace
