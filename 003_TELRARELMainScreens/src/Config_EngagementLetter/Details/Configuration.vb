Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace Config_EngagementLetter.Details
  ''' <summary>
  ''' Builds the engagement letter settings screen's parts and shows the Config row's engagement
  ''' letter values: the texts the emails and the terms report use, and the terms email switch.
  ''' </summary>
  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region "Declarations"
    ''' <summary>
    ''' Created last in Initialise and used only by GetScreenView, which builds a fresh layout from
    ''' it on each call.
    ''' </summary>
    Private _view As View
    Private _businessLogic As BusinessLogic
    ''' <summary>
    ''' Kept only so a second Initialise does not build a second Controller and attach a second Save
    ''' click handler.
    ''' </summary>
    Private _controller As Controller

    ''' <summary>The Config row shown; saved back under its ID.</summary>
    Friend Property ConfigID As Integer?
#End Region

    ''' <summary>
    ''' Controller reads this property when it wires the Save click, so it must already be set when
    ''' the Controller is constructed.
    ''' </summary>
    Friend ReadOnly Property BusinessLogic As BusinessLogic
      Get
        Return _businessLogic
      End Get
    End Property

    ''' <summary>
    ''' Casts the base class's untyped _fields to this screen's Fields type; it stays Nothing until
    ''' Initialise builds it, including when access is denied.
    ''' </summary>
    Friend Shadows ReadOnly Property Fields As Fields
      Get
        Return CType(_fields, Fields)
      End Get
    End Property

    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
      MyBase.SpawnParameters = spawnParameters
      MyBase.IsInitialised = False
      ' Clears any abort state left from an earlier run, so the Finally check below reflects only
      ' failures from this call.
      MyBase.ClearAbortAndClose()

      MyBase.ScreenName = "Config_EngagementLetter.Details"
      MyBase.ScreenTitle = "Engagement Letter & Info"

      ' A user refused the Admin group leaves before any part is built, so Fields, BusinessLogic,
      ' Controller and View all stay Nothing.
      If WFSV.CurrentUser.SecurityContext.GetPermissionType("Admin", False) = PermissionType.AccessDenied Then
        AccessDenied($"User has Access Denied permission for Admin Security Group", "You do not have permission to access to this screen", "Initialise")
        Exit Sub
      End If

      Try
        'create objects
        If _fields Is Nothing Then _fields = New Fields(Me)
        ' Order matters: the Controller constructor reads Fields.MainSaveButton and BusinessLogic,
        ' so both must exist before it. The Is Nothing guards keep the same instances across
        ' repeated Initialise calls.
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        If IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)
      End Try
    End Sub

    ''' <summary>
    ''' Each control applies its own ControlPermissions, using the Admin group and design type set
    ''' in Fields, so the CC address box ends up read-only.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
      With Fields
        .EngagementLetterCCEmailAddressTextBox.ControlPermissions.ApplyPermissionType()
        .EngagementLetterCCEmailAddressTextBox_Label.ControlPermissions.ApplyPermissionType()
        .EngagementLetterEmailIntroTextTextBox.ControlPermissions.ApplyPermissionType()
        .EngagementLetterEmailIntroTextTextBox_Label.ControlPermissions.ApplyPermissionType()
        .EngagementLetterTermsInfoTextTextBox.ControlPermissions.ApplyPermissionType()
        .EngagementLetterTermsInfoTextTextBox_Label.ControlPermissions.ApplyPermissionType()
        .IsEngagementLetterTermsEmailRequiredCheckBox.ControlPermissions.ApplyPermissionType()
        .IsEngagementLetterTermsEmailRequiredCheckBox_Label.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

    Public Overrides Sub ShowScreen()
      ' Values are loaded before IsInitialised is set, so the screen is never marked initialised
      ' while its fields are still empty.
      Refresh()
      MyBase.IsInitialised = True
    End Sub

    ''' <summary>
    ''' Reads the Config row again and writes its engagement letter values into the fields.
    ''' </summary>
    Public Overrides Sub Refresh()
      Dim result = RENNONOR.DataLayer.Config.Get()
      If Not result.Success OrElse result.Data.Rows.Count = 0 Then
        ' A successful read with zero rows reports "No Config row was found", while a failed read
        ' reports the data layer's own message. Either way the screen is closed at once, since
        ' there is no Try block here.
        SetAbortAndClose(New Exception(If(result.Success, "No Config row was found", result.ExtendedErrorMessage)))
        My.Forms.MainForm.ScreenCriticalError(Me)
        Exit Sub
      End If
      Dim row As DataRow = result.Data.Rows(0)
      ' Kept so that BusinessLogic saves back to the same row it loaded.
      ConfigID = row.Field(Of Integer)(TELRAREL.Common.DAL.Silos.Config.Fields.CONFIGID)
      ' Events are suppressed while values are written, so loading does not fire the control
      ' change handlers.
      WFSV.IsSuppressEvents = True
      With Fields
        .EngagementLetterCCEmailAddressTextBox.Value = row.Field(Of String)(TELRAREL.Common.DAL.Silos.Config.Fields.ENGAGEMENTLETTERCCEMAILADDRESS)
        .EngagementLetterEmailIntroTextTextBox.Value = row.Field(Of String)(TELRAREL.Common.DAL.Silos.Config.Fields.ENGAGEMENTLETTEREMAILINTROTEXT)
        .EngagementLetterTermsInfoTextTextBox.Value = row.Field(Of String)(TELRAREL.Common.DAL.Silos.Config.Fields.ENGAGEMENTLETTERTERMSINFOTEXT)
        ' Field(Of String) yields Nothing for a null column, but Field(Of Boolean) needs a
        ' non-null value in this column.
        .IsEngagementLetterTermsEmailRequiredCheckBox.IsChecked = row.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.Config.Fields.ISENGAGEMENTLETTERTERMSEMAILREQUIRED)
      End With
      WFSV.IsSuppressEvents = False
      MyBase.IsContentShowing = True
    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
      Return _view.CreateScreen
    End Function

  End Class

End Namespace
