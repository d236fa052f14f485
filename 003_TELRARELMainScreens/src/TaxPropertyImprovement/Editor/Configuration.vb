' Builds and drives the rental property improvement editor dialog. Initialise first checks the
' user's permission on the "TDO Submissions" security group, then creates Fields, DataBinder,
' BusinessLogic, Controller and View, passing each this configuration. The order matters because
' the Controller constructor reads Fields and BusinessLogic to attach its handlers. ShowScreen
' clears the cached screen data, calls Refresh to bind data, permissions and state, sets Save as
' the accept button, records initial values, and only then marks the screen initialised. Failures
' during setup or refresh go through SetAbortAndClose and are reported to
' MainForm.ScreenCriticalError.
Imports System.Drawing
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Structures

Namespace TaxPropertyImprovement.Editor

  Public Class Configuration
    Inherits Base.Configuration

#Region "Private Fields"

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _SpawnParameters As SpawnParameters

    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

#End Region

#Region "Properties"

    Public Property SpawnParameters() As SpawnParameters
      Get
        Return _SpawnParameters
      End Get
      Set(value As SpawnParameters)
        _SpawnParameters = value
      End Set
    End Property

    ''' <summary>
    ''' Typed as Object, so calls made through Screen (ActiveControl, AcceptButton, GetNextControl)
    ''' are late-bound; this file does not turn on Option Strict, unlike Controller and State.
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
        Return _fields
      End Get
    End Property

    ''' <summary>
    ''' True when the focused control's Name is exactly "CancelButton".
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        Return Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

#End Region

#Region "Configuration Method"

    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

      ' DirectCast requires this editor's own SpawnParameters type; any other type throws here,
      ' outside the Try below.
      Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)

      ' Ensure that the configuration no longer required to abort
      IsInitialised = False
      ' Resetting IsInitialised and the abort flag means the next Refresh rebinds everything, and
      ' RefreshControls clears the fields and takes the ID from the new spawn parameters.
      ClearAbortAndClose()

      DialogWidth = 620
      DialogHeight = 342

      ScreenName = "TaxPropertyImprovement.Editor"
      ScreenTitle = "Rental Property Improvement"

      With WFSV.CurrentUser.SecurityContext

        ' On Access Denied the method returns before any helper is created, so on a fresh
        ' configuration Fields, DataBinder, BusinessLogic, Controller and View stay Nothing.
        If .GetPermissionType("TDO Submissions") = PermissionType.AccessDenied Then
          AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"))
          Exit Sub
        End If

      End With

      Try

        ' Each helper is created only when missing, so a repeated Initialise reuses the existing
        ' instances and does not attach the Controller's handlers twice.
        If _fields Is Nothing Then _fields = New Fields(Me)

        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)

        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)

        If _controller Is Nothing Then _controller = New Controller(Me)

        If _view Is Nothing Then _view = New View(Me)

      Catch ex As ScreenDataException

        ' A ScreenDataException also passes its parameter text and user-facing message; any other
        ' exception passes only itself.
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception

        SetAbortAndClose(ex)

      Finally

        ' Runs on success and on failure, so any abort flagged above is reported as a critical
        ' screen error.
        If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)

      End Try

    End Sub

#End Region

#Region "IEditor Implementation Methods"

    ''' <summary>
    ''' Covers every editable input and its label, the address box, and the Save and Delete buttons;
    ''' MainCancelButton is not in this list.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

      With Fields

        .CurrencyIDComboBox.ControlPermissions.ApplyPermissionType()
        .ImprovementAmtTextBox.ControlPermissions.ApplyPermissionType()
        .ImprovementAmtTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ImprovementDateDatePicker.ControlPermissions.ApplyPermissionType()
        .ImprovementDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
        .ImprovementTypeIDComboBox.ControlPermissions.ApplyPermissionType()
        .ImprovementTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .OtherImprovementTextTextBox.ControlPermissions.ApplyPermissionType()
        .OtherImprovementTextTextBox_Label.ControlPermissions.ApplyPermissionType()
        .PropertyShortAddressTextBox.ControlPermissions.ApplyPermissionType()
        .PropertyShortAddressTextBox_Label.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
        .MainDeleteButton.ControlPermissions.ApplyPermissionType()

      End With

    End Sub

    ''' <summary>
    ''' The order matters: Refresh needs IsInitialised still False to do a full first bind, and
    ''' SetControlInitialValues must run after binding so it captures the loaded values.
    ''' </summary>
    Public Overrides Sub ShowScreen()

      ' Suppress all events
      WFSV.IsSuppressEvents = True

      ' Clear all cache items prior to binding
      SCREENDATA.CacheItem = Nothing
      SCREENDATA.CurrencyIDComboBox_CACHEITEM = Nothing
      SCREENDATA.ImprovementTypeIDComboBox_CACHEITEM = Nothing
      WFSV.IsSuppressEvents = False

      ' Bind data into screen
      Refresh()

      ' Set the accept button so that clicking the enter key will invoke it
      Screen.AcceptButton = _fields.MainSaveButton.ButtonControl

      ' Define the initial value of fields that will cause it to appear dirty
      DataBinder.SetControlInitialValues()

      ' Flagged the screen as initialised, this prevents re-initialising controls like combo box
      IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()

      Try

        ' Only refresh all the screen data once and then when explicitly instructed to
        ' This occurs when not initialised (initial refresh) and the DataBinder is dirty (a change has been made
        ' We also test whether the current CacheItem is actually valid, as it can be invalidated (cache flush) by other screens
        If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
          ' RefreshControls can throw ScreenDataException when a lookup or the record fails to
          ' load; the Catch blocks below turn that into an abort.
          _dataBinder.RefreshControls()
        End If

        IsContentShowing = True

        ' Refresh settings and control settings as necessary
        _businessLogic.Main_RefreshControlPermissions(UserInteractionType.[Default])
        ' Permissions are applied before RefreshState, so state-driven changes act on controls
        ' that already carry their permission type.
        _businessLogic.RefreshState()

        SelectInitialControl()

        ' Flag main form for menu refresh
        If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

      Catch ex As ScreenDataException

        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception

        SetAbortAndClose(ex)

      Finally

        ' Unlike Initialise, this reports the critical error only when the abort is not a
        ' validation failure.
        If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)

      End Try

    End Sub

    Public Overrides Function GetScreenView() As Layout.Panels.LayoutPanel
      Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)

      _businessLogic.KeyDown(key)

    End Sub

    ''' <summary>
    ''' Focus and then Select the preferred control; when none is set, fall back to the first
    ''' tab-stop control on the form.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()

      If InitialControl IsNot Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
      Else
        SelectFirstControl()
      End If

    End Sub

#End Region

    ''' <summary>
    ''' Walks the form's tab order recursively and skips controls without TabStop. Each call raises
    ''' currentIndex, and past limit it gives up: with the default limit of 50, the 51st call
    ''' returns Nothing instead of recursing further.
    ''' </summary>
    Friend Function GetNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As System.Windows.Forms.Control

      currentIndex += 1
      If currentIndex > limit Then Return Nothing

      Dim c As System.Windows.Forms.Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

      ' Nothing here means the form has no further control in that direction.
      If c Is Nothing OrElse c.TabStop Then
        Return c
      Else
        Return GetNextControl(currentControl:=c, isForward:=True, currentIndex:=currentIndex, limit:=limit)
      End If

    End Function

    Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean)

      ' Only tab-stop controls are considered, nested containers are searched, and the search
      ' wraps from the last control back to the first.
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

    End Sub

    Friend Sub SelectFirstControl()

      ' Starting from the form itself selects its first tab-stop control.
      Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

      ' A NonMaskedTextBox that gains focus has its text selection reset.
      If TypeOf (Screen.ActiveControl) Is NonMaskedTextBox Then
        CType(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
      End If

    End Sub

  End Class

End Namespace
