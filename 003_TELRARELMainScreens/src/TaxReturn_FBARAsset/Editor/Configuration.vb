' Sets up and drives the foreign financial accounts editor dialog. Initialise checks access and
' builds the helper objects, ShowScreen clears cached data and triggers the first Refresh, and
' Refresh reloads controls through the DataBinder and reapplies permissions and state through
' BusinessLogic. Each helper receives this object and reaches the others through its properties,
' so it is the shared hub for fields, cached screen data and flags such as IsInitialised and
' IsAbortAndClose. Initialise must run before ShowScreen, because Refresh and the property getters
' use the objects it creates.
Imports System.Windows.Forms
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Interfaces
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Namespace TaxReturn_FBARAsset.Editor
   Public Class Configuration
      Inherits RalnoRo.WinForms.Base.Configuration
      Private _view As View
      Private _dataBinder As DataBinder
      Private _businessLogic As BusinessLogic
      Private _controller As Controller

      Public Property SpawnParameters As SpawnParameters

#Region "Public Properties"


      Friend Property IsCloseOnSave As Boolean = True
      Friend Property IsResetOnSave As Boolean = False

#End Region

#Region "Friend Properties"

      ''' <summary>
      ''' DialogForm is exposed as Object, so members used on it below, such as ActiveControl and
      ''' GetNextControl, are resolved by late binding at run time.
      ''' </summary>
      Friend ReadOnly Property Screen() As Object
         Get
            Return DialogForm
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

      Friend ReadOnly Property Fields() As Fields
         Get
            Return _fields
         End Get
      End Property

#End Region

#Region "Private Properties"

      ''' <summary>
      ''' Matches the focused control by its Name text, not by reference to a specific button
      ''' object.
      ''' </summary>
      Friend ReadOnly Property IsCancelButtonActive As Boolean
         Get
            Return Screen.ActiveControl.Name = "CancelButton"
         End Get
      End Property

#End Region

#Region "Initialise"

      ''' <summary>
      ''' Resets the abort state and dialog size and titles first, then returns before any helper is
      ''' built if the user's TDO Submissions permission is DenyAccess.
      ''' </summary>
      Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
         Me.SpawnParameters = spawnParameters
         IsInitialised = False
         ClearAbortAndClose()
         DialogWidth = 620
         DialogHeight = 313
         ScreenName = "TaxReturn_FBARAsset.Editor"
         ScreenTitle = "Foreign Financial Accounts"

         If Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = RalnoRo.WinForms.Security.PermissionType.DenyAccess Then
            AccessDenied($"User has Access Denied permission for TDO Submissions Security Group", "You do not have permission to access to this screen")
            Return
         End If

         ' Helpers are created at most once and in this order because the Controller constructor
         ' wires Fields events to BusinessLogic handlers, so both must exist first; a
         ' ScreenDataException passes its parameter and user messages on to the abort.
         Try
            If _fields Is Nothing Then
               _fields = New Screens.TaxReturn_FBARAsset.Editor.Fields(Me)
            End If
            If _dataBinder Is Nothing Then
               _dataBinder = New DataBinder(Me)
            End If
            If _BusinessLogic Is Nothing Then
               _BusinessLogic = New BusinessLogic(Me)
            End If
            If _controller Is Nothing Then
               _Controller = New Controller(Me)
            End If
            If _view Is Nothing Then
               _View = New View(Me)
            End If

         Catch e As ScreenDataException
            SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)

         Catch ex As Exception
            SetAbortAndClose(ex)

         Finally
            ' A failure in either catch leaves IsAbortAndClose set, and the main form is then told
            ' the screen hit a critical error.
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
         End Try
      End Sub

#End Region

#Region "ApplyInitialPermissions"

      Public Overrides Sub ApplyInitialPermissions()
         With Fields
            .FBARAssetYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            .FBARAssetYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .FBARFiledYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            .FBARFiledYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .FBARFilingReqYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            .FBARFilingReqYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .ForeignAccountYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            .ForeignAccountYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
         End With
      End Sub

#End Region

#Region "ShowScreen"

      Public Overrides Sub ShowScreen()
         ' Cached rows are cleared with events suppressed; while IsInitialised is False, the
         ' Refresh that follows reloads every control through DataBinder.RefreshControls.
         Settings.WFSV.IsSuppressEvents = True
         SCREENDATA.CacheItem = Nothing
         SCREENDATA.FBARAssetYNAnswerIDComboBox_CACHEITEM = Nothing
         SCREENDATA.FBARFiledYNAnswerIDComboBox_CACHEITEM = Nothing
         SCREENDATA.FBARFilingReqYNAnswerIDComboBox_CACHEITEM = Nothing
         SCREENDATA.ForeignAccountYNAnswerIDComboBox_CACHEITEM = Nothing

         Settings.WFSV.IsSuppressEvents = False
         Refresh()
         DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
         DataBinder.SetControlInitialValues()
         ' Set last so that later Refresh calls reload controls only when the binder is dirty or
         ' the screen data is invalid.
         IsInitialised = True
      End Sub

#End Region

#Region "Refresh"

      Public Overrides Sub Refresh()
         Try
            ' Controls reload only on first show, after unsaved changes, or when SCREENDATA
            ' reports invalid data; permissions, state and focus are reapplied on every call.
            If IsInitialised = False OrElse _dataBinder.IsDirty OrElse SCREENDATA.IsValid() = False Then
               _DataBinder.RefreshControls()
            End If
            IsContentShowing = True
            _BusinessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh, Nothing)
            _BusinessLogic.RefreshState()
            Call SelectInitialControl()
            If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
         Catch e As ScreenDataException
            SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)

         Catch ex As Exception
            SetAbortAndClose(ex)

         Finally
            ' Errors flagged as validation do not escalate to a critical screen error, even though
            ' the abort flag is set.
            If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
         End Try
      End Sub

#End Region

#Region "GetScreenView"

      Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
         Return _view.CreateScreen()
      End Function

#End Region

#Region "KeyDown"

      Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
         _BusinessLogic.KeyDown(key)
      End Sub

#End Region

#Region "SelectControl"

      Public Overrides Sub SelectInitialControl()
         If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
         Else
            SelectFirstControl()
         End If
      End Sub

      ''' <summary>
      ''' Walks the tab order from currentControl, recursing past controls whose TabStop is False.
      ''' Each call adds one to currentIndex, so with the default limit of 50 the 51st call returns
      ''' Nothing instead of cycling forever; Nothing also comes back when the form has no next
      ''' control.
      ''' </summary>
      Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
         currentIndex += 1
         If currentIndex > limit Then Return Nothing

         Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
         If nextControl IsNot Nothing AndAlso nextControl.TabStop = False Then
            Return GetNextControl(nextControl, isForward, currentIndex, limit)
         Else
            Return nextControl
         End If

      End Function

      Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
         Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
      End Sub

      Friend Sub SelectFirstControl()
         ' Starting the search from the form itself selects its first tab stop; a NonMaskedTextBox
         ' landed on then has its selection reset.
         Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

         If TypeOf Screen.ActiveControl Is TextBoxes.NonMaskedTextBox Then
            DirectCast(Screen.ActiveControl, TextBoxes.NonMaskedTextBox).ResetSelection()
         End If
      End Sub


#End Region

   End Class
End Namespace
