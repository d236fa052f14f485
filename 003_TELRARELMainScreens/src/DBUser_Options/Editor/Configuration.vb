Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace DBUser_Options.Editor
  ''' <summary>
  ''' Builds the user options editor's parts and shows the signed-in user's own options: the change
  ''' log option saved on the user's row, and the ones the main program keeps in WFSV.
  ''' </summary>
  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region "Declarations"
    ''' <summary>
    ''' These three parts are created only once by Initialise, and later Initialise calls reuse
    ''' them, so each object and each event handler exists once per configuration.
    ''' </summary>
    Private _view As View
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
#End Region

    ''' <summary>
    ''' Controller reads this property in its constructor to attach the button handlers, so
    ''' _businessLogic must be set before _controller is created.
    ''' </summary>
    Friend ReadOnly Property BusinessLogic As BusinessLogic
      Get
        Return _businessLogic
      End Get
    End Property

    ''' <summary>
    ''' This casts the base class's _fields, so it returns Nothing until Initialise has created the
    ''' Fields.
    ''' </summary>
    Friend Shadows ReadOnly Property Fields As Fields
      Get
        Return CType(_fields, Fields)
      End Get
    End Property

    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
      MyBase.SpawnParameters = spawnParameters
      MyBase.IsInitialised = False
      MyBase.ClearAbortAndClose()

      'screen settings
      MyBase.DialogWidth = 450
      MyBase.DialogHeight = 250
      MyBase.ScreenName = "DBUser_Options.Editor"
      MyBase.ScreenTitle = "User Options"

      ' The user is checked before any part is created; on AccessDenied the method leaves early
      ' and every part stays Nothing.
      If WFSV.CurrentUser.SecurityContext.GetPermissionType("Universal Full Access", False) = PermissionType.AccessDenied Then
        AccessDenied($"User has Access Denied permission for Universal Full Access Security Group", "You do not have permission to access to this screen", "Initialise")
        Exit Sub
      End If

      Try
        'create objects
        If _fields Is Nothing Then _fields = New Fields(Me)
        ' The order matters: Fields first, then BusinessLogic, then Controller, whose constructor
        ' reads both of them.
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        ' The abort flag was cleared at the start of this call, so it is set here only by a
        ' failure while creating the parts.
        If IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)
      End Try
    End Sub

    ''' <summary>
    ''' These are exactly the controls that Fields gives a security group; the Cancel button has
    ''' none and is not listed.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
      With Fields
        .HasChangeLogCheckBox.ControlPermissions.ApplyPermissionType()
        .HasChangeLogCheckBox_Label.ControlPermissions.ApplyPermissionType()
        .IsAutoCollapseFilterPanelCheckBox.ControlPermissions.ApplyPermissionType()
        .IsAutoCollapseFilterPanelCheckBox_Label.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

    ''' <summary>
    ''' The options are read each time the screen shows: the change log option from the user's row,
    ''' the others from this session's values.
    ''' </summary>
    Public Overrides Sub ShowScreen()
      ' If the user's row cannot be read, the screen aborts at once and IsInitialised stays False.
      Dim userResult = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WFSV.CurrentUser.UserID)
      If Not userResult.Success Then
        SetAbortAndClose(New Exception(userResult.ExtendedErrorMessage))
        My.Forms.MainForm.ScreenCriticalError(Me)
        Exit Sub
      End If
      ' The flag is raised only while the two check boxes are loaded from stored values and
      ' lowered right after.
      WFSV.IsSuppressEvents = True
      ' The first row of the result holds the change log value.
      Fields.HasChangeLogCheckBox.IsChecked = userResult.Data.Rows(0).Field(Of Boolean)(TELRAREL.Common.DAL.Silos.DBUser_DALSecurity.Fields.HASCHANGELOG)
      Fields.IsAutoCollapseFilterPanelCheckBox.IsChecked = WFSV.IsAutoCollapseFilterPanel
      WFSV.IsSuppressEvents = False
      Refresh()
      ' This makes Enter run the Save handler.
      DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
      MyBase.IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
      MyBase.IsContentShowing = True
      ' The subtitle shows the current user's display name and is reset on every refresh.
      Fields.HeaderPanelSubTitleLabel.Caption = WFSV.CurrentUser.DisplayName
    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
      Return _view.CreateScreen
    End Function

  End Class

End Namespace
