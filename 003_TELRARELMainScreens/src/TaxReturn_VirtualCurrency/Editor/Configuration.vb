Imports RalnoRo.WinForms
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Core
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Main.Screens.TaxReturn_VirtualCurrency.Shared


Namespace TaxReturn_VirtualCurrency.Editor


    ''' <summary>
    ''' Hub of the screen: it owns Fields, DataBinder, BusinessLogic, Controller and View, and hands
    ''' each one this instance.
    ''' </summary>
    Public Class Configuration : Inherits Base.Configuration


#Region " PRIVATE DECLARATIONS "

        ' private declarations
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

#End Region


#Region " PUBLIC PARAMETERS "


        ' placed _spawnParams in enableActions
        ' but i think they can go in every screen to access either to call themselves or call others
        ' updated by spawnparameters.vb ctor
        Private _SpawnParameters As SpawnParameters
        Public Property SpawnParameters As SpawnParameters
            Get
                Return _SpawnParameters
            End Get
            Set(value As SpawnParameters)
                _SpawnParameters = value
            End Set
        End Property


        ' place holders for future use
        Friend Property IsCloseOnSave As Boolean = True
        ''' <summary>
        ''' Together with IsCloseOnSave above, these defaults decide the branches taken after a
        ''' successful save in MainSaveButton_Click.
        ''' </summary>
        Friend Property IsResetOnSave As Boolean = False

        ' direct link to screen data via common objects
        ' the screen object is assigned when the screen is initialised
        Friend ReadOnly Property Screen As Object
            Get
                ' Screen is typed Object, so calls made through it (ActiveControl,
                ' SelectNextControl, GetNextControl) are late-bound and resolve at run time.
                Return Me.DialogForm
            End Get
        End Property

#End Region


#Region " PRIVATE CLASSES "

        Friend ReadOnly Property BusinessLogic As BusinessLogic
            Get
                Return Me._businessLogic
            End Get
        End Property

        Friend ReadOnly Property DataBinder As DataBinder
            Get
                Return Me._dataBinder
            End Get
        End Property

        Friend Shadows ReadOnly Property Fields As Fields
            Get
                Return Me._fields
            End Get
        End Property

        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                ' This needs a focused control. With no ActiveControl, the late-bound Name lookup
                ' throws.
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

#End Region


#Region " CONFIGURE SCREEN "

        ''' <summary>
        ''' The security check runs before any screen class is created, so a denied user gets no
        ''' Fields, DataBinder or View.
        ''' </summary>
        Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

            ' passed in SpawnParameters
            Me.SpawnParameters = spawnParameters

            ' IMPORTANT - DEV MUST RESET
            Me.IsInitialised = False

            ' reset on initialise
            Me.ClearAbortAndClose()

            ' screen dimensions
            Me.DialogWidth = 620
            Me.DialogHeight = 371

            ' screen identifiers
            Me.ScreenName = "TaxReturn_VirtualCurrency.Editor"
            Me.ScreenTitle = "Virtual Currency"

            ' *** SECURITY - HOF CHECK
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = PermissionType.None Then
                Me.AccessDenied($"User has Access Denied permission for TDO Submissions Security Group", "You do not have permission to access to this screen", "Initialise")
                ' This exit happens before the Try, so the critical-error path in Finally does not
                ' run on denial.
                Exit Sub
            End If

            Try
                ' Create the local controls. 
                ' Every screen requires Fields, DataBinder and Business Logic classes. 
                ' In ADV30 these were added automatically when Screen template was generated. 
                ' If GUI has a grid, ADV30 also added a Search Controller class.

                If _fields Is Nothing Then _fields = New Fields(Me)
                ' Each class is created only when missing, so calling Initialise again keeps the
                ' existing instances and their state.
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

            Catch sdex As Structures.ScreenDataException
                SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex, Nothing, Nothing, Nothing)
            Finally
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub


        Public Overrides Sub ApplyInitialPermissions()
            ' SET INITIAL PERMISSIONS (HARDCODING REVIEW)
            ' set initial permissions to what will be endlessly replicated by states
            With Me.Fields
                .VirtualCurrencyNotesTextBox.ControlPermissions.ApplyPermissionType()
                .VirtualCurrencyNotesTextBox_Label.ControlPermissions.ApplyPermissionType()
                .VirtualCurrencyYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .VirtualCurrencyYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With

        End Sub


        ''' <summary>
        ''' Refresh runs while IsInitialised is still False, so the data always loads here.
        ''' IsInitialised is set True last, so later Refresh calls reload only when dirty or when
        ''' SCREENDATA is invalid.
        ''' </summary>
        Public Overrides Sub ShowScreen()

            ' clear any previously set VirtualCurrencyYNAnswerIDComboBox
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            SCREENDATA.VirtualCurrencyYNAnswerIDComboBox_CACHEITEM = Nothing
            WFSV.IsSuppressEvents = False

            ' pre load data
            Refresh()

            ' set accept button
            DirectCast(Me.DialogForm, Form).AcceptButton = Fields.MainSaveButton.ButtonControl

            '  set initial control values on the screen after initialising
            DataBinder.SetControlInitialValues()
            ' finally, when the data has been loaded, set the state to True
            ' this flags the Refresh business logic after this to refresh
            Me.IsInitialised = True

        End Sub


#End Region


#Region " REFRESH CONTROLS - ABSTRACT "


        ''' <summary>
        ''' Refresh screen which is kicked off in the main form when the Tax Return is selected
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        Public Overrides Sub Refresh()

            ' Save and Cancel permissions are set before RefreshState, so RefreshState's
            ' ApplyPermissionType calls come last.
            Try
                '  check if data re-loading is required
                '  either the first time the screen is loaded or the data is dirty
                If Not Me.IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
                    ' refresh data
                    '  REFRESH SCREEN
                    _dataBinder.RefreshControls()
                End If

                ' set the flag to indicate when main form is loading and when it's finished
                ' ensures the correct code is run when refreshing the permissions/states
                Me.IsContentShowing = True

                '  HIDE GRID OR REFRESH PERMISSIONS
                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Loading)

                ' set permissions and state based on current business rules
                _businessLogic.RefreshState()

                ' set focus
                Me.SelectInitialControl()

                If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

            Catch sdex As Structures.ScreenDataException
                Me.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)
            Catch ex As Exception
                Me.SetAbortAndClose(ex, Nothing, Nothing, Nothing)

            Finally
                ' reset to Nothing and refresh form
                If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try


        End Sub


        Public Overrides Function GetScreenView() As LayoutPanel
            Return Me._view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            BusinessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectInitialControl()
            If Me.InitialControl IsNot Nothing Then
                Me.InitialControl.Focus()
                Me.InitialControl.Select()
            Else
                SelectFirstControl()
            End If
        End Sub

        ''' <summary>
        ''' Recursion is capped: with the default limit of 50, the 51st call returns Nothing instead
        ''' of walking further.
        ''' </summary>
        Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
            currentIndex += 1
            If currentIndex > limit Then Return Nothing
            currentControl = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
            If currentControl IsNot Nothing AndAlso Not currentControl.TabStop Then
                Return GetNextControl(currentControl, True, currentIndex, limit)
            Else
                Return currentControl
            End If
        End Function

        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            ' wrap:=True makes F8 on the last tab stop go to the first, and F7 on the first go to
            ' the last.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstControl()
            ' Starting from the form itself selects its first tab stop. A text box that gets focus
            ' has its selection reset.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
            If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
                DirectCast(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
            End If
        End Sub

#End Region


    End Class

    ''' <summary>
    ''' Immutable snapshot built by GetState on every RefreshState. The flags are not updated
    ''' between refreshes.
    ''' </summary>
    Public Structure State
        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property Edit As Boolean
        Public ReadOnly Property IsNotValidNationality As Boolean
        Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
        Public ReadOnly Property VirtualCurrencyYNAnswerID_IsNotYes As Boolean
        Public Sub New(Add As Boolean, Edit As Boolean, IsNotValidNationality As Boolean, TaxReturnStatusID_IsFinal As Boolean, VirtualCurrencyYNAnswerID_IsNotYes As Boolean)
            Me.Add = Add
            Me.Edit = Edit
            Me.IsNotValidNationality = IsNotValidNationality
            Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
            Me.VirtualCurrencyYNAnswerID_IsNotYes = VirtualCurrencyYNAnswerID_IsNotYes
        End Sub
    End Structure
End Namespace
