Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace Login_TwoFactor.Editor
  ''' <summary>
  ''' Asks a user with two-factor authentication how the access code is to come, and has it sent. It
  ''' closes with OK once the way is chosen; Login_TwoFactorValidate then takes the code.
  ''' </summary>
  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region "Declarations"
    ''' <summary>
    ''' These four helpers are created once in Initialise. A later Initialise call keeps them, so
    ''' the Controller's handlers are not attached a second time.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    ''' <summary>
    ''' Set from the parameters handed to Initialise. DataBinder reads the user ID, the default way,
    ''' the masked address and the setup-email flag from it.
    ''' </summary>
    Property SpawnParameters As SpawnParameters

    ''' <summary>
    ''' Typed as Object, so calls on it such as SelectNextControl and ActiveControl are resolved at
    ''' run time against the dialog form.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
      Get
        Return DialogForm
      End Get
    End Property

#End Region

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
        Return _Fields
      End Get
    End Property

    ''' <summary>
    ''' The cast is outside the Try below, so an exception from it reaches the caller instead of
    ''' going through SetAbortAndClose.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
      Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
      MyBase.IsInitialised = False
      MyBase.ClearAbortAndClose()

      'screen settings
      MyBase.DialogWidth = 520
      MyBase.DialogHeight = 265
      MyBase.ScreenName = "Login_TwoFactor.Editor"
      MyBase.ScreenTitle = "Two Factor Authentication"

      ' No access check: nobody is signed in before this screen.
      Try
        'create objects
        If _Fields Is Nothing Then _Fields = New Fields(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        ' Order matters here. Fields must exist before the Controller attaches handlers to its
        ' controls, and BusinessLogic must exist before the Controller points those handlers at
        ' its methods.
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)
      Catch ex As ScreenDataException
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        ' If any object could not be created, the critical error screen is raised at once.
        If IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)
      End Try
    End Sub

    ''' <summary>
    ''' Applies the permission type of the combo box, its label and Next. Close is not in this list.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
      With Fields
        .TwoFactorTypeIDComboBox.ControlPermissions.ApplyPermissionType()
        .TwoFactorTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

    ''' <summary>
    ''' refresh screen content
    ''' </summary>
    Public Overrides Sub ShowScreen()
      ' Refresh runs while IsInitialised is still False, so the controls are filled from the spawn
      ' parameters. IsInitialised becomes True only at the end, so later Refresh calls skip
      ' RefreshControls and keep the user's choice.
      Refresh()

      ' Pressing Enter in the dialog goes on to the code.
      DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
      _dataBinder.SetControlInitialValues()
      MyBase.IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
      Try
        If Not MyBase.IsInitialised Then
          _dataBinder.RefreshControls()
        End If

        MyBase.IsContentShowing = True

        ' Next and Close are enabled again on every refresh.
        _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Refresh)

        Fields.HeaderPanelSubTitleLabel.Caption = _dataBinder.GetScreenSubTitle

        ' Focus goes to InitialControl when one is set; otherwise it goes to the first tab stop of
        ' the dialog.
        SelectInitialControl()
      Catch ex As ScreenDataException
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        ' Unlike the other handlers, this one raises the critical error screen only when
        ' IsNotValidation is also true.
        If IsAbortAndClose AndAlso IsNotValidation Then My.Forms.MainForm.ScreenCriticalError(Me)
      End Try
    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
      Return _view.CreateScreen
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
      'business logic active key down events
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

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
      ' With wrap:=True, F8 on the last tab stop goes to the first one, and F7 on the first goes
      ' to the last.
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
      ' Passing the dialog itself as the starting control selects its first tab stop in forward
      ' order.
      Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

  End Class

End Namespace
