' Sets up the child care expenses editor screen and holds the shared objects its other classes
' reach through it. Initialise checks the "TDO Submissions" permission and then builds the fields,
' custom methods, data binder, business logic, controller and view. ShowScreen clears cached data
' and both grids, then calls Refresh. Refresh reloads controls when needed and refreshes the
' grids, permissions, state and focus. Errors in Initialise or Refresh set the abort flag through
' SetAbortAndClose, and the Finally blocks report them to MainForm.ScreenCriticalError.
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms.Settings

Namespace TaxReturn_DependentExpense.Editor

Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods
    Public Property SpawnParameters As SpawnParameters

    Friend Property CustomMethodResult As ICustomMethodResult
    ''' <summary>
    ''' ShowScreen sets this back to False on every show.
    ''' </summary>
    Friend Property IsCloseOnSave As Boolean = False
    Friend Property IsResetOnSave As Boolean = False

#Region "Special Properties - Do Not Modify"

    Friend ReadOnly Property Screen() As Object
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

    Friend ReadOnly Property IsCancelButtonActive() As Boolean
        Get
            ' True only when the focused control's Name is exactly "CancelButton".
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    Friend ReadOnly Property CustomMethods As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property


#End Region

#Region "Partial Interface/Base Class Methods - Do Not Modify"
    ''' <summary>
    ''' Resets the init and abort flags and sets the dialog size before the permission check. A
    ''' denied user therefore leaves with none of the screen's objects created.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
        Me.SpawnParameters = spawnParameters
        Me.IsInitialised = False
        Me.ClearAbortAndClose()
        Me.DialogWidth = 920
        Me.DialogHeight = 824
        '--------------------------------------------------------------------------------------------------
        Me.ScreenName = "TaxReturn_DependentExpense.Editor"
        Me.ScreenTitle = "Child Care Expenses"


        If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions") = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
            AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"),
                         "You do not have permission to access to this screen",
                         "Initialise")
            Exit Sub
        End If

        Try
            ' Order matters here: Fields comes first because the others read config.Fields.
            ' Controller comes after BusinessLogic because its constructor attaches BusinessLogic
            ' handlers. Each object is created only when it is Nothing, so calling Initialise
            ' again reuses the existing ones.
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

            ' This line of code is positioned here - below the _fields line above, which creates the new table fields object. 
            _customMethods.Initialise()

        Catch ex As ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As System.Exception
            SetAbortAndClose(ex)

        Finally
            ' Runs on success as well as failure, but reports a critical error only when a Catch
            ' above set the abort flag.
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try

    End Sub

    Public Overrides Sub ApplyInitialPermissions()

        Dim f = Fields
        With f
            .DependentExpenseYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            .DependentExpenseYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .Main_AddTaxDependentExpenseButton.ControlPermissions.ApplyPermissionType()
            .Main_AddTaxDependentProviderButton.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()

    End With
    End Sub


    Public Overrides Sub ShowScreen()
        ' The cache resets and grid clears run while WFSV.IsSuppressEvents is True. The flag is
        ' lifted before Refresh.
        WFSV.IsSuppressEvents = True

        SCREENDATA.CacheItem = Nothing
        SCREENDATA.DependentExpenseYNAnswerIDComboBox_CACHEITEM = Nothing
        TaxDependentExpenseGrid_DATA.CacheItem = Nothing
        Me.Fields.TaxDependentExpenseGrid.Clear()
        TaxDependentProviderGrid_DATA.CacheItem = Nothing
        Me.Fields.TaxDependentProviderGrid.Clear()

        WFSV.IsSuppressEvents = False

        Refresh()

        ' Pressing Enter in the dialog triggers the Save button.
        DialogForm.AcceptButton = Me.Fields.MainSaveButton.ButtonControl

        ' Runs after Refresh, so it works on controls that were just refreshed.
        _dataBinder.SetControlInitialValues()
        IsCloseOnSave = False

        IsInitialised = True
    End Sub
    Public Overrides Sub Refresh()
        Try
            ' Controls are reloaded only on first show, when the binder is dirty, or when
            ' SCREENDATA is not valid. Otherwise the values on screen are kept.
            If (Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid()) Then _dataBinder.RefreshControls()

            IsContentShowing = True
            If IsContentShowing Then
                _businessLogic.RefreshGrids_MainTab()

            End If

            ' An abort raised during the grid refresh skips the permission, state and focus steps.
            If IsAbortAndClose Then Exit Sub

            _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Everyone)

            _businessLogic.RefreshState()

            SelectInitialControl()

            If RENNONOR.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If

        Catch ex As ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As System.Exception
            SetAbortAndClose(ex)

        Finally
            ' Unlike Initialise, a critical error is reported only when IsNotValidation is also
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

        ' A control set as InitialControl takes priority over the first tab stop.
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstControl()
        End If

    End Sub

    ''' <summary>
    ''' Walks the tab order, recursing past controls whose TabStop is False. currentIndex becomes 1
    ''' on the first call, so with limit 50 the 51st call returns Nothing. It also returns Nothing
    ''' when the form has no further control.
    ''' </summary>
    Friend Function GetNextControl(currentControl As System.Windows.Forms.Control,
                                 isForward As Boolean,
                                 Optional currentIndex As Integer = 0,
                                 Optional limit As Integer = 50) As System.Windows.Forms.Control

        ' Incremenet the safe-guard counter to prevent infinite loop
        currentIndex += 1

        ' Check if the safe-guard is triggered
        If currentIndex > limit Then Return Nothing

        Dim c As System.Windows.Forms.Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
        If c IsNot Nothing AndAlso c.TabStop = False Then
            Return GetNextControl(currentControl:=c, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)
        Else
            Return c
        End If

    End Function

    Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control,
                                 isForward As Boolean)
        ' Unlike GetNextControl, this wraps around and skips non-tab-stop controls itself.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
        ' Starting from the screen itself selects the first tab-stop control. If that control is a
        ' NonMaskedTextBox, its text selection is reset.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
        If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
            CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
        End If
    End Sub

#End Region

End Class
End Namespace
