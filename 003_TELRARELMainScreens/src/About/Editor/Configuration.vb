Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace About.Editor
  ''' <summary>
  ''' Builds the About box's parts and shows the program's name, the version recorded in the
  ''' database, the database it is connected to and the signed-in user.
  ''' </summary>
  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region "Declarations"
    ''' <summary>
    ''' These three and _fields are created once by Initialise and kept across later Initialise
    ''' calls.
    ''' </summary>
    Private _view As View
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
#End Region

    ''' <summary>
    ''' Controller reads this to attach the Close handler, so it must be set before Controller is
    ''' created.
    ''' </summary>
    Friend ReadOnly Property BusinessLogic As BusinessLogic
      Get
        Return _businessLogic
      End Get
    End Property

    ''' <summary>
    ''' Casts the base class's field holder to this screen's Fields; it is Nothing until Initialise
    ''' has built it.
    ''' </summary>
    Friend Shadows ReadOnly Property Fields As Fields
      Get
        Return CType(_fields, Fields)
      End Get
    End Property

    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
      MyBase.SpawnParameters = spawnParameters
      MyBase.IsInitialised = False
      ' Clears any abort left from an earlier run, so the Finally below reacts only to a failure
      ' in this run.
      MyBase.ClearAbortAndClose()

      'screen settings
      MyBase.DialogWidth = 450
      MyBase.DialogHeight = 300
      MyBase.ScreenName = "About.Editor"
      MyBase.ScreenTitle = "About"

      ' The permission check runs before anything is built, so a denied user returns with Fields,
      ' Controller and View still unset.
      If WFSV.CurrentUser.SecurityContext.GetPermissionType("Universal Full Access", False) = PermissionType.AccessDenied Then
        AccessDenied($"User has Access Denied permission for Universal Full Access Security Group", "You do not have permission to access to this screen", "Initialise")
        Exit Sub
      End If

      Try
        'create objects
        If _fields Is Nothing Then _fields = New Fields(Me)
        ' Order matters. Controller reads Fields and BusinessLogic when it attaches the Close
        ' handler, so both must exist first. The Is Nothing checks keep a second Initialise from
        ' attaching that handler again.
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        ' Runs on both success and failure. Because the flag was cleared at the start, only the
        ' exception caught above can set it here.
        If IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)
      End Try
    End Sub

    Public Overrides Sub ApplyInitialPermissions()
    End Sub

    ''' <summary>
    ''' The version is the latest row of the CurrentVersion silo, read each time the box shows.
    ''' </summary>
    Public Overrides Sub ShowScreen()
      Dim versionResult = RENNONOR.DataLayer.CurrentVersion.Get()
      ' ShowScreen has no Finally, so a failed read reports to MainForm itself and returns before
      ' any label is filled or IsInitialised is set.
      If Not versionResult.Success Then
        SetAbortAndClose(New Exception(versionResult.ExtendedErrorMessage))
        My.Forms.MainForm.ScreenCriticalError(Me)
        Exit Sub
      End If
      With Fields
        .AppNameLabel.Caption = RENNONOR.AppDisplayName
        ' An empty silo leaves the version label blank instead of failing.
        If versionResult.Data.Rows.Count > 0 Then
          Dim row As DataRow = versionResult.Data.Rows(0)
          ' Each part is read as Integer?, so a NULL column prints as nothing. For example,
          ' MAJORVERSION 3, MINORVERSION NULL and BUILDVERSION 12 show as 3..12.
          .VersionLabel.Caption = $"{row.Field(Of Integer?)("MAJORVERSION")}.{row.Field(Of Integer?)("MINORVERSION")}.{row.Field(Of Integer?)("BUILDVERSION")}"
        End If
        .DatabaseLabel.Caption = RENNONOR.DataLayer.DBConnection.AppDbCredentials.Database
        .UserLabel.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole
      End With
      ' Refresh fills the header subtitle, so it must run after Fields exists.
      Refresh()
      ' Makes Enter close the box, since Close is its only button.
      DialogForm.AcceptButton = Fields.MainCancelButton.ButtonControl
      ' Set only after a successful show; Initialise cleared it at the start.
      MyBase.IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
      MyBase.IsContentShowing = True
      Fields.HeaderPanelSubTitleLabel.Caption = RENNONOR.AppDisplayName
    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
      ' Needs Initialise to have created _view first. Each call returns a new layout around the
      ' same controls.
      Return _view.CreateScreen
    End Function

  End Class

End Namespace
