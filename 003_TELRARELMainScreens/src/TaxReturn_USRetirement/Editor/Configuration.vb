' Builds and drives the editor dialog. Initialise checks the security group and then creates the
' Fields, DataBinder, BusinessLogic, Controller and View once each. The Controller is created
' after Fields and BusinessLogic because its constructor attaches handlers to both. ShowScreen
' clears the cached items, refreshes, sets Save as the accept button and records the initial
' control values before marking the screen initialised. Refresh reloads controls when needed, then
' recomputes permissions and focus, and keyboard handling is passed to BusinessLogic.
Option Explicit On
Option Infer Off

Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxReturn_USRetirement.Editor
Public Class Configuration
	Inherits RalnoRo.WinForms.Base.Configuration


	Private _view As View
	Private _dataBinder As DataBinder
	Private _businessLogic As BusinessLogic
	Private _controller As Controller
	Public Property SpawnParameters As SpawnParameters
    ''' <summary>
    ''' By default a successful save closes the dialog with OK; IsResetOnSave only has an effect
    ''' when this is False.
    ''' </summary>
    Friend Property IsCloseOnSave As Boolean = True
	Friend Property IsResetOnSave As Boolean = False

	''' <summary>
	''' Typed as Object, so calls such as ActiveControl and SelectNextControl on it are resolved
	''' late, at run time.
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
			Return CType(_fields, Fields)
		End Get
	End Property

	Friend ReadOnly Property IsCancelButtonActive As Boolean
		Get
			Return Screen.ActiveControl.Name = "CancelButton"
		End Get
	End Property


	''' <summary>
	''' IsInitialised and any earlier abort are cleared before the permission check. If the "TDO
	''' Submissions" group is Disabled for the current user, AccessDenied is called and no
	''' components are created.
	''' </summary>
	Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
		Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
        IsInitialised = False
        ClearAbortAndClose()

		DialogWidth = 375
		DialogHeight = 226
		ScreenName = "TaxReturn_USRetirement.Editor"
        ScreenTitle = "US Retirement or Social Security Income"
		If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = RalnoRo.WinForms.Security.PermissionType.Disabled Then
			AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen")
			Exit Sub
		End If

        Try
            ' Each component is created only when Nothing, so a repeated Initialise reuses the
            ' existing instances.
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
        Catch sdEx As TELRAREL.Common.Structures.ScreenDataException
            SetAbortAndClose(sdEx, sdEx.Message, sdEx.ParameterText, sdEx.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try
    End Sub

	''' <summary>
	''' Applies initial permissions to the combo, its label and Save; Cancel is not included.
	''' </summary>
	Public Overrides Sub ApplyInitialPermissions()
		With Fields
			.USRetirementYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
			.USRetirementYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
			.MainSaveButton.ControlPermissions.ApplyPermissionType()
		End With
	End Sub

    Public Overrides Sub ShowScreen()
		WFSV.IsSuppressEvents = True
		SCREENDATA.CacheItem = Nothing
		SCREENDATA.USRetirementYNAnswerIDComboBox_CACHEITEM = Nothing
        WFSV.IsSuppressEvents = False
        ' Refresh runs while IsInitialised is still False, so the first show always reloads the
        ' controls. SetControlInitialValues runs afterwards, so the loaded values become the
        ' baseline.
        Refresh()
		DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
		DataBinder.SetControlInitialValues()
        IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
        Try
			' Controls are reloaded on first show, when the binder is dirty, or when the screen
			' data is not valid; otherwise the current control values are kept.
			If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
                _dataBinder.RefreshControls()
            End If
            IsContentShowing = True
			' Modal permissions are set before state permissions are reset and applied in
			' RefreshState.
			_businessLogic.Main_RefreshControlPermissions(UserInteractionType.Refresh)
			_businessLogic.RefreshState()
            SelectInitialControl()
            If RENNONOR.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If
        Catch sdex As TELRAREL.Common.Structures.ScreenDataException
            SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            ' Unlike the other handlers, the critical error is raised only when IsNotValidation is
            ' also true.
            If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
        End Try
    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
        Return _view.CreateScreen()
    End Function

	Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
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
	''' Retrieves  next control As  intended to reveal subsequent control <paramref name="currentControl"/>
	''' </summary>
	''' <param name="currentControl">The Control from which we begin determining the next control in <paramref name="isForward"/> direction</param>
	''' <param name="isForward">The direction in which we seek the next control. <c>True</c> if forward, <c>False</c> in reverse</param>
	Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
		currentIndex += 1
		If currentIndex > limit Then Return Nothing

		Dim candidateControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

		' handle "CallMethod type" hidden Categorys: if the current control is not selective we seek the subsequent control.
		If candidateControl IsNot Nothing AndAlso candidateControl.TabStop = False Then
			Return GetNextControl(currentControl:=candidateControl, isForward:=True, currentIndex:=currentIndex, limit:=limit)
		Else
			Return candidateControl
		End If
	End Function

	''' <summary>
	''' Selects "next" control starting with <paramref name="currentControl"/> in <paramref name="isForward"/> direction
	'''  moving in specified direction until the control is "tab-selectable". Does not return this Control
	''' there for subsequent operations.
	''' </summary>
	''' <param name="isForward"><c>True</c> selects in forward direction; <c>False</c> selects in reverse direction</param>
	Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
		' With wrap True, moving forward from the last tab stop selects the first, and moving
		' backward from the first selects the last.
		Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
	End Sub

	''' <summary>
	'''  Selects the first selectable control from left-to-right from top-to-bottom
	''' </summary>
	Friend Sub SelectFirstControl()
		' Starting from the form itself selects its first tab-stop control. If that control is a
		' NonMaskedTextBox, its selection is then reset.
		Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
		If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then
			DirectCast(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
		End If
	End Sub
End Class
End Namespace
