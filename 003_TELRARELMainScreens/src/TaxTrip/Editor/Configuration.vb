Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports TELRAREL.Common.Structures

Namespace TaxTrip.Editor


''' <summary>Provides the main configuration methods for this screen</summary>
Partial Public Class Configuration

    Inherits RalnoRo.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods
    Private _SpawnParameters As SpawnParameters
    Private _CustomMethodResult As ICustomMethodResult
    Private _IsCloseOnSave As Boolean = True
    Private _IsResetOnSave As Boolean = False

#Region " Properties "

    Public Property SpawnParameters() As SpawnParameters
        Get
            Return _SpawnParameters
        End Get
        Set(ByVal value As SpawnParameters)
            _SpawnParameters = value
        End Set
    End Property

    Friend Property CustomMethodResult() As ICustomMethodResult
        Get
            Return _CustomMethodResult
        End Get
        Set(ByVal value As ICustomMethodResult)
            _CustomMethodResult = value
        End Set
    End Property

    Friend Property IsCloseOnSave() As Boolean
        Get
            Return _IsCloseOnSave
        End Get
        Set(ByVal value As Boolean)
            _IsCloseOnSave = value
        End Set
    End Property

    Friend Property IsResetOnSave() As Boolean
        Get
            Return _IsResetOnSave
        End Get
        Set(ByVal value As Boolean)
            _IsResetOnSave = value
        End Set
    End Property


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
            Return CType(_fields, Fields)
        End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive() As Boolean
        Get
            ' Screen is typed as Object, so this is a late-bound call. A control must have focus
            ' when this is read, because Name is read straight off ActiveControl.
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    Friend ReadOnly Property CustomMethods() As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property
#End Region

#Region " Initialisation "

    ' WARNING!!! DO NOT call PerformTabEvent() or LeaveControl() within Initialise()
    Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)

        ' The cast happens before the Try. A spawn parameter of any other type throws here, and
        ' the abort-and-close handling below never sees it.
        Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)
        ' Keeping this False makes the first Refresh() load every control and run PostInitialise
        ' once; ShowScreen() sets it True afterwards.
        IsInitialised = False ' this will be changed to true in Refresh();
        ' Clears any abort left by an earlier pass, so the Finally test below reflects only this
        ' run.
        ClearAbortAndClose()

        DialogWidth = 620
        DialogHeight = 313

        ScreenName = "TaxTrip.Editor"
        ScreenTitle = "Trip Back to US"

        ' Check that the user has at least basic permissions before initialising
        If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions") = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
            ' Exits before any helper object is created, so Fields, DataBinder, BusinessLogic and
            ' the rest stay Nothing on this path.
            AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen")
            Exit Sub
        End If

        Try

            ' instantiate all our objects
            If _fields Is Nothing Then
                ' Each object is created only if missing, so calling Initialise again on the same
                ' instance reuses the existing objects.
                _fields = New Fields(Me)
            End If
            If _customMethods Is Nothing Then
                _customMethods = New CustomMethods(Me)
            End If

            If _dataBinder Is Nothing Then
                _dataBinder = New DataBinder(Me)
            End If
            If _businessLogic Is Nothing Then
                _businessLogic = New BusinessLogic(Me)
            End If
            ' Controller's constructor attaches handlers from Fields to BusinessLogic methods, so
            ' Fields and BusinessLogic must already exist at this point.
            If _controller Is Nothing Then
                _controller = New Controller(Me)
            End If
            If _view Is Nothing Then
                _view = New View(Me)
            End If

            ' Runs only after every helper object exists, so the custom code can reach all of
            ' them.
            _customMethods.Initialise()

        Catch e As ScreenDataException
            SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            ' Close as there is an invalid ClientID
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try

    End Sub

    Public Overrides Sub ApplyInitialPermissions()

        ' Set permissions here for any buttons or controls
        With Fields

            ' Header - Action Bar
            .ArrivalDateDatePicker.ControlPermissions.ApplyPermissionType()
            .ArrivalDateDatePicker_Label.ControlPermissions.ApplyPermissionType()

            ' Line 2
            .DepartureDateDatePicker.ControlPermissions.ApplyPermissionType()
            .DepartureDateDatePicker_Label.ControlPermissions.ApplyPermissionType()

            ' Line 3
            .TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()
            .TSJTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()

            ' Line 4
            .WorkingDaysTextBox.ControlPermissions.ApplyPermissionType()
            .WorkingDaysTextBox_Label.ControlPermissions.ApplyPermissionType()

            ' existing buttons
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
            .MainDeleteButton.ControlPermissions.ApplyPermissionType()

        End With
    End Sub

    Public Overrides Sub ShowScreen()

        ' turn off suppress events
        WFSV.IsSuppressEvents = True
        ' The cached data is cleared with events suppressed, so no change handler runs against
        ' half-reset data.
        SCREENDATA.CacheItem = Nothing
        SCREENDATA.TSJTypeIDComboBox_CACHEITEM = Nothing
        WFSV.IsSuppressEvents = False

        ' Runs while IsInitialised is still False, which forces a full load and the one-off
        ' PostInitialise.
        Refresh()

        DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

        ' Set ControlInitialValues (if initialised bool, set SetControlInitialValues() in Refresh())
        DataBinder.SetControlInitialValues()

        IsInitialised = True

        ' Everything done, this is when control goes to the user.

    End Sub

    Public Overrides Sub Refresh()

        Try

            ' this method will only refresh controls if the screen is not initialised 
            ' or the databinder IsDirty property is true or if there is a change in the screens data
            If Not IsInitialised OrElse DataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then

                DataBinder.RefreshControls()

            End If

            IsContentShowing = True

            ' this needs to be inside the above Method so 
            ' PostInitialise and RefreshControlPermisions()
            ' are only called 1 time, we don't want to repeat 
            ' these everytime the screen refreshes
            If Not IsInitialised Then

                ' A validation message is shown and the screen closes; any other message becomes a
                ' ScreenDataException and aborts the screen.
                CustomMethodResult = CustomMethods.PostInitialise

                If CustomMethodResult.HasMessage Then
                    If CustomMethodResult.IsValidation Then
                        Helpers.MessageBoxHelper.ShowOK(CustomMethodResult.Message)
                        ValidateAndClose()
                        Exit Sub
                    Else
                        Throw New ScreenDataException(CustomMethodResult)
                    End If
                End If

            End If

            ' Permissions are applied before state, so RefreshState works on controls whose
            ' permissions are already set.
            BusinessLogic.Main_RefreshControlPermissions() ' set the permissions of the controls based on the current state & data

            BusinessLogic.RefreshState()  ' sets the state of the controls based on the current state & data

            SelectInitialControl()

            If RENNONOR.IsRefreshMenuCount Then ' This is to refresh Task and  Exception Counts
                MainForm.RefreshMenuItems()
            End If

        Catch e As ScreenDataException
            SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            ' If there is a down cast error close the screen 
            If IsAbortAndClose AndAlso IsNotValidation Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try

    End Sub

#End Region


#Region " CreateView() "

    Public Overrides Function GetScreenView() As LayoutPanel
        Return _view.CreateScreen
    End Function

#End Region


#Region " Main Animiation Methods "

#End Region


#Region " Event Handlers "

    Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)

        _businessLogic.KeyDown(key)

    End Sub

#End Region


#Region " Control Navigation Methods "

    Public Overrides Sub SelectInitialControl()

        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
            ' text box select does nothing - Probably because the focus has
            ' not been set when this is processed, therefore no text is selected
        Else
            SelectFirstControl()
        End If

    End Sub

    ' Base function overriden to skip controls with TabStop=False (Along with SelectNextControl())
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

        ' The limit bounds the recursion. With the default of 50, at most 50 controls are
        ' examined, and the 51st call returns Nothing, so a run of non-tab-stop controls cannot
        ' recurse without end.
        currentIndex += 1

        If currentIndex > limit Then
            Return Nothing
        End If

        ' Get next control
        Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

        If nextControl IsNot Nothing Then
            If Not nextControl.TabStop Then
                Return GetNextControl(nextControl, isForward, currentIndex, limit)
            Else
                Return nextControl
            End If
        End If

        ' Return nothing, there are no more controls in this manner
        Return Nothing

    End Function

    ''' <summary>
    ''' Overriden to skip controls with TabStop=False
    ''' </summary>
    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
        ' wrap:=True moves from the last tab stop back to the first instead of stopping.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    ''' <summary>
    ''' Overriden to skip controls with TabStop=False
    ''' </summary>
    Friend Sub SelectFirstControl()
        ' Starting from the form itself selects the first tab-stop control in tab order.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

        ' Note, This is not working correctly for New methods
        ' Combo boxes are not loading, select is not happening

        If TypeOf (Screen.ActiveControl) Is NonMaskedTextBox Then
            CType(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
        End If

    End Sub

#End Region

End Class


#Region " Enumerations "

''' <summary> Structure used to define the state of a controls Control </summary>
Public Structure State

    ''' <summary>
    ''' Screen State Conditions Enum Auto Generated
    ''' User-facing state values defined in tblStates
    ''' System state values designated by comments as added manually
    ''' </summary>

    ' User Facing
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean

    Public ReadOnly Property HasProformaData As Boolean
    Public ReadOnly Property InclSpouse_IsNo As Boolean
    Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
    Public ReadOnly Property VersionNoEquals1 As Boolean

    ''' <summary>
    ''' Constructor, Set properties
    ''' User State Diff - For any user facing states defined as DIFF for the item
    ''' Add SYS DIFF comments as necessary for controls that are DIFF because of an SYS state not a user facing state
    ''' </summary>
    Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal HasProformaData As Boolean, ByVal InclSpouse_IsNo As Boolean, ByVal TaxReturnStatusID_IsFinal As Boolean, ByVal VersionNoEquals1 As Boolean)

        ' ReadOnly auto-properties can only be assigned here, so a State value is fixed once it is
        ' built.
        Me.Add = Add
        Me.Edit = Edit

        Me.HasProformaData = HasProformaData
        Me.InclSpouse_IsNo = InclSpouse_IsNo
        Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
        Me.VersionNoEquals1 = VersionNoEquals1

    End Sub

End Structure

#End Region

End Namespace
