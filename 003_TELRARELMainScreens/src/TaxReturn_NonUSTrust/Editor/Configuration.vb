' Sets up and drives the non-US trust editor dialog, and defines the State snapshot that its
' business logic reads. Initialise checks the user's security group, then builds the Fields,
' DataBinder, BusinessLogic, Controller and View parts, passing each one this configuration as the
' hub they share. ShowScreen clears cached list items, runs Refresh and marks the screen
' initialised; Refresh reloads controls when needed and then asks BusinessLogic to recompute
' permissions and state. Key presses and focus movement pass through here to BusinessLogic and the
' dialog form.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main

Namespace TaxReturn_NonUSTrust.Editor
    ' ****************************************************************************************************  
    ' *****************************              Configuration          ****************************
    ' ****************************************************************************************************
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration
        ''' <summary>
        ''' The screen's collaborators, each built at most once in Initialise and given this
        ''' configuration, so they can reach one another through it.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _SpawnParameters As SpawnParameters

        ''' <summary>
        ''' Defaults: a successful save closes the dialog instead of resetting or reloading it.
        ''' </summary>
        Public Sub New()
            IsCloseOnSave = True
            IsResetOnSave = False
        End Sub

        Public Property SpawnParameters As SpawnParameters
            Get
                Return _SpawnParameters
            End Get
            Set(ByVal value As SpawnParameters)
                _SpawnParameters = value
            End Set
        End Property

        Friend Property IsCloseOnSave As Boolean
        Friend Property IsResetOnSave As Boolean

        ''' <summary>
        ''' Typed as Object, so calls such as ActiveControl and SelectNextControl on it bind late,
        ''' at run time, to the dialog form.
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

        ' ************************************************************************************************************************* 
        ' *****************************                Fields          ********************************************************* 
        ' ************************************************************************************************************************* 
        Friend Shadows ReadOnly Property Fields() As Fields
            Get
                ' Narrows the base class's _fields to this screen's Fields type; Shadows hides the
                ' base member only when it is accessed through this type.
                Return CType(_fields, Fields)
            End Get
        End Property

        Friend ReadOnly Property IsCancelButtonActive() As Boolean
            Get
                ' True only when the focused control is named CancelButton.
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        ' ****************************************************************************************************
        ' *****************************                Initialise          ****************************
        ' **************************************************************************************************** 
        Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
            IsInitialised = False
            ClearAbortAndClose()

            DialogWidth = 340
            DialogHeight = 255
            ScreenName = "TaxReturn_NonUSTrust.Editor"
            ScreenTitle = "Non-US Trusts"

            ' Users with NoAccess on the TDO Submissions group are denied access, and the method
            ' returns before this call creates any of the screen's parts.
            If (WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = RalnoRo.WinForms.Security.PermissionType.NoAccess) Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen")
                Return
            End If

            Try
                ' Each part is created only if it is missing, so calling Initialise again keeps
                ' the existing instances and their state.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

            Catch dbEx As ScreenDataException
                SetAbortAndClose(dbEx, dbEx.Message, dbEx.ParameterText, dbEx.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        ' ****************************************************************************************************
        ' *****************************                Permissions        ****************************
        ' **************************************************************************************************** 
        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .NonUSTrustQuestionnaireYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .NonUSTrustQuestionnaireYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .NonUSTrustYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .NonUSTrustYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        ' ****************************************************************************************************
        ' *****************************                ShowScreen          ****************************
        ' **************************************************************************************************** 
        Public Overrides Sub ShowScreen()
            ' Events are suppressed only while the cached items are cleared, and suppression is
            ' turned off before Refresh, so the handlers run normally during the refresh.
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            SCREENDATA.NonUSTrustQuestionnaireYNAnswerIDComboBox_CACHEITEM = Nothing
            SCREENDATA.NonUSTrustYNAnswerIDComboBox_CACHEITEM = Nothing
            WFSV.IsSuppressEvents = False
            Refresh()
            ' Pressing Enter in the dialog activates the Save button's control.
            CType(DialogForm, Form).AcceptButton = Fields.MainSaveButton.ButtonControl
            DataBinder.SetControlInitialValues()
            ' IsInitialised is set last, and Initialise cleared it, so the Refresh above always
            ' reloads the controls on first show.
            IsInitialised = True
        End Sub

        ' ****************************************************************************************************
        ' *****************************               Refresh          ****************************
        ' **************************************************************************************************** 
        Public Overrides Sub Refresh()
            Try
                ' Controls are reloaded when the screen is not yet initialised, has unsaved
                ' changes, or its screen data fails validation; otherwise the current values are
                ' kept.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
                    _dataBinder.RefreshControls()
                End If
                IsContentShowing = True
                ' Permissions are refreshed before state: the first call sets modal permissions
                ' from the dirty flag, and the second resets and reapplies the state permissions.
                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Load)
                _businessLogic.RefreshState()
                SelectInitialControl()
                If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
            Catch dbEx As ScreenDataException
                SetAbortAndClose(dbEx, dbEx.Message, dbEx.ParameterText, dbEx.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' Unlike the other handlers, this one raises a critical error only when
                ' IsNotValidation is also true.
                If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        ' ****************************************************************************************************
        ' *****************************                GetScreenView          ****************************
        ' **************************************************************************************************** 
        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen()
        End Function

        ' ****************************************************************************************************
        ' *****************************                KeyDown          ************************************
        ' **************************************************************************************************** 
        Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
            ' All key handling is passed on to BusinessLogic.
            _businessLogic.KeyDown(key)
        End Sub

        ' ****************************************************************************************************
        ' *****************************                SelectInitialControl          *************************
        ' **************************************************************************************************** 
        Public Overrides Sub SelectInitialControl()
            ' An explicit InitialControl takes priority; otherwise the first tab stop on the form
            ' is selected.
            If Me.InitialControl IsNot Nothing Then
                Me.InitialControl.Focus()
                Me.InitialControl.Select()
            Else
                SelectFirstControl()
            End If
        End Sub

        ' ****************************************************************************************************
        ' *****************************                Control Parsing          ****************************
        ' **************************************************************************************************** 
        Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
            ' Counts recursion depth: the first call makes it 1, and with the default limit of 50
            ' the 51st nested call returns Nothing, which bounds the walk when controls keep being
            ' skipped.
            currentIndex += 1
            If currentIndex > limit Then
                Return Nothing
            End If
            Dim nextControl As Control = Screen.GetNextControl(currentControl, isForward)

            ' Controls with TabStop off are skipped by recursing from them; the recursive call
            ' always passes True, so a backward search that meets a skipped control carries on
            ' forward from it.
            If (nextControl IsNot Nothing AndAlso nextControl.TabStop = False) Then
                Return GetNextControl(nextControl, True, currentIndex, limit)
            End If

            Return nextControl
        End Function

        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            ' The trailing arguments are tab stops only, include nested children, and wrap around
            ' at the end.
            Screen.SelectNextControl(currentControl, isForward, True, True, True)
        End Sub

        Friend Sub SelectFirstControl()
            ' Starting from the form itself selects its first tab stop; if that is a
            ' NonMaskedTextBox, its selection is then reset.
            Screen.SelectNextControl(Screen, True, True, True, True)
            If (TypeOf (Screen.ActiveControl) Is NonMaskedTextBox) Then
                CType(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
            End If

        End Sub
    End Class

    ''' <summary>
    ''' Read-only snapshot built by BusinessLogic.GetState and read by RefreshState to choose Read
    ''' overrides; Add and Edit are set as opposites, but RefreshState reads only the other three
    ''' flags.
    ''' </summary>
    Public Structure State
        ReadOnly Property Add As Boolean
        ReadOnly Property Edit As Boolean
        ReadOnly Property IsNotValidNationality As Boolean
        ReadOnly Property NonUSTrustYNAnswerID_IsNotYes As Boolean
        ReadOnly Property TaxReturnStatusID_IsFinal As Boolean

        Sub New(Add As Boolean, Edit As Boolean, IsNotValidNationality As Boolean, NonUSTrustYNAnswerID_IsNotYes As Boolean, TaxReturnStatusID_IsFinal As Boolean)
            _Add = Add
            _Edit = Edit
            _IsNotValidNationality = IsNotValidNationality
            _NonUSTrustYNAnswerID_IsNotYes = NonUSTrustYNAnswerID_IsNotYes
            _TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
        End Sub

    End Structure
End Namespace
