' Configures and drives the editor dialog: size, title, access check, and creation of its
' collaborating objects. Initialise must run first; it builds Fields, DataBinder, BusinessLogic,
' Controller and View in that order, and Controller needs the earlier objects to wire events.
' ShowScreen clears cached items, runs Refresh, and then marks the screen initialised. Refresh
' reloads controls while uninitialised, dirty or invalid, then recomputes permissions and state
' and sets focus. Keyboard and navigation calls are forwarded to BusinessLogic or to the dialog
' form.
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Structures
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports Telerik.WinControls

Namespace DBFragmentField.Editor
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration


    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    Public Property SpawnParameters() As SpawnParameters
    ''' <summary>
    ''' The defaults mean a successful save closes the dialog with DialogResult OK.
    ''' </summary>
    Friend Property IsCloseOnSave() As Boolean = True
    Friend Property IsResetOnSave() As Boolean = False

#Region " Configuration requirements "

#Region " Commonly used members "

    ''' <summary>
    ''' Typed as Object, so calls made through it such as ActiveControl are late-bound.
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

    ''' <summary>
    ''' Re-exposes the inherited _fields typed as this screen's Fields.
    ''' </summary>
    Friend Shadows ReadOnly Property Fields() As Fields
        Get
            Return _fields
        End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive() As Boolean
        Get
            Return Me.Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

#End Region

    ''' <summary>
    ''' A Restricted permission exits before any collaborator is created. The Is Nothing guards let
    ''' a repeated Initialise reuse the existing objects, so event handlers are not wired a second
    ''' time.
    ''' </summary>
    Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)

        Me.SpawnParameters = spawnParameters

        Me.IsInitialised = False

        'initialise system properties and permissions
        Me.ClearAbortAndClose()

        Me.DialogWidth = 820
        Me.DialogHeight = 545
        Me.ScreenName = "DBFragmentField.Editor"
        Me.ScreenTitle = "CCH Export Field"

        If WFSV.CurrentUser.SecurityContext.GetPermissionType("CCH Export Import Info", False) = PermissionType.Restricted Then
            Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "CCH Export Import Info"), "You do not have permission to access to this screen", "Initialise")
            Exit Sub
        End If

        Try

            If _fields Is Nothing Then _fields = New Fields(Me)

            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)

            'initialise layout
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            ' Created after Fields and BusinessLogic because its constructor attaches handlers
            ' from one to the other.
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

        Catch ex As Common.Structures.ScreenDataException
            SetAbortAndClose(Ex, Ex.Message, Ex.ParameterText, Ex.UserErrorMessage, , "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\DBFragmentField\DBFragmentField.Editor\Configuration.vb", "Initialise")
        Catch ex As System.Exception
            SetAbortAndClose(Ex, , , , , "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\DBFragmentField\DBFragmentField.Editor\Configuration.vb", "Initialise")
        Finally
            If Me.IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' The cancel button is not listed; Main_RefreshControlPermissions sets its permission.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

        Dim fld = Fields

        fld.BusinessLogicTextTextBox.ControlPermissions.ApplyPermissionType()
        fld.BusinessLogicTextTextBox_Label.ControlPermissions.ApplyPermissionType()
        fld.FragmentFieldFullNameTextBox.ControlPermissions.ApplyPermissionType()
        fld.FragmentFieldFullNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        fld.IsCompleteCheckBox.ControlPermissions.ApplyPermissionType()
        fld.IsCompleteCheckBox_Label.ControlPermissions.ApplyPermissionType()
        fld.ScreenControlIDComboBox.ControlPermissions.ApplyPermissionType()
        fld.ScreenControlIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        fld.WorkSheetNameTextBox.ControlPermissions.ApplyPermissionType()
        fld.WorkSheetNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        fld.MainSaveButton.ControlPermissions.ApplyPermissionType()

    End Sub

    Public Overrides Sub ShowScreen()

        ' Event suppression is switched on around clearing the cached items.
        WFSV.IsSuppressEvents = True
        SCREENDATA.CacheItem = Nothing
        SCREENDATA.ScreenControlIDComboBox_CACHEITEM = Nothing
        WFSV.IsSuppressEvents = False

        'get content and initialise
        Me.Refresh()

        ' Pressing Enter in the dialog triggers the save button.
        Me.DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl 'main save
        DataBinder.SetControlInitialValues()

        ' Set last, so the Refresh above still reloads the controls from data.
        Me.IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()
        Try
            'apply data
            If Not Me.IsInitialised OrElse DataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
                DataBinder.RefreshControls()
            End If

            Me.IsContentShowing = True

            BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.Initialise)


            With Fields
                .HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle
            End With

            ' Runs after the permission refresh so the save button's reset state reflects the
            ' modal type just set.
            BusinessLogic.RefreshState()

            'set initial select
            SelectInitialControl()

            If RENNONOR.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If

        Catch ex As Common.Structures.ScreenDataException
            SetAbortAndClose(Ex, Ex.Message, Ex.ParameterText, Ex.UserErrorMessage, , "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\DBFragmentField\DBFragmentField.Editor\Configuration.vb", "Refresh")
        Catch ex As System.Exception
            SetAbortAndClose(Ex, , , , , "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\DBFragmentField\DBFragmentField.Editor\Configuration.vb", "Refresh")
        Finally
            ' The critical error is raised only when the abort flag is set and IsNotValidation is
            ' also True.
            If Me.IsAbortAndClose And Me.IsNotValidation Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

#Region " Views "

    Public Overrides Function GetScreenView() As LayoutPanel

        Return _view.CreateScreen()

    End Function

#End Region

#Region " KeyDown handlers "

    Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)

        _businessLogic.KeyDown(key)
    End Sub

#End Region

#Region " Screen control and field navigation "

    Public Overrides Sub SelectInitialControl()

        If Me.InitialControl IsNot Nothing Then
            Me.InitialControl.Focus()
            Me.InitialControl.Select()
        Else
            SelectFirstControl()
        End If

    End Sub

    ''' <summary>
    ''' currentIndex starts at 0, so the first call counts 1. Controls without a tab stop are
    ''' skipped by recursing from them, and the 51st lookup with the default limit of 50 returns
    ''' Nothing, which bounds the search.
    ''' </summary>
    Friend Function GetNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean, Optional currentIndex As Integer = Nothing, Optional limit As Integer = 50) As System.Windows.Forms.Control

        currentIndex += 1
        If currentIndex > limit Then Return Nothing

        Dim retval As System.Windows.Forms.Control = Screen.GetNextControl(currentControl, isForward)

        If retval IsNot Nothing Then
            If Not retval.TabStop Then
                Return GetNextControl(retval, True, currentIndex, limit)
            End If
        End If
        Return retval

    End Function

    Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean)

        ' tabStopOnly, nested and wrap are all True, so F8 on the last control moves to the first
        ' one.
        Screen.SelectNextControl(currentControl, isForward, True, True, True)

    End Sub

    Friend Sub SelectFirstControl()

        ' Starting from the form itself selects its first tab-stop control.
        Screen.SelectNextControl(Screen, True, True, True, True)
        If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
            DirectCast(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
        End If

    End Sub

#End Region

#End Region

End Class
End Namespace
