' Builds and drives a dialog editor for one gift record, made up of the Configuration class, a
' Controller class and a State structure. Initialise checks the user's permission, then creates
' the Fields, CustomMethods, DataBinder, BusinessLogic, Controller and View components, each given
' this Configuration, and runs the custom initialisation. ShowScreen clears cached SCREENDATA
' items, calls Refresh, makes the save button the Enter key target and sets initial control
' values. Refresh rebinds data when needed, runs PostInitialise on the first pass, then reapplies
' permissions, subtitle, state and focus. Failures in Initialise or Refresh are caught, recorded
' through SetAbortAndClose and reported to MainForm.ScreenCriticalError.
Imports TELRAREL.Common.Constants
Imports TELRAREL.Common.Controls.ComboBoxes
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.SDS
Imports TELRAREL.Common.SDS.TaxGift_ToPerson
Imports TELRAREL.Common.TaxGift_ToPerson
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings
Namespace TaxGift_ToPerson.Editor
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region "_____ Internal Instance Variables _______________________________________________________________________________________________"


    ''' <summary>
    ''' Component instances are kept across calls; Initialise creates each one only while it is
    ''' still Nothing.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

    ''' <summary>
    ''' Assigned from the argument of Initialise each time it runs.
    ''' </summary>
    Private _SpawnParameters As SpawnParameters
    ''' <summary>
    ''' Holds the most recent result from the custom methods; Refresh stores PostInitialise's result
    ''' here and then decides whether to show a message or throw.
    ''' </summary>
    Private _CustomMethodResult As ICustomMethodResult

    ''' <summary>
    ''' Defaults are close-on-save True and reset-on-save False.
    ''' </summary>
    Private _IsCloseOnSave As Boolean = True
    Private _IsResetOnSave As Boolean = False

#End Region

#Region "___ Properties: Special _________________________________________________________________________________________________________"


    Public Property SpawnParameters As SpawnParameters
        Get
            Return _SpawnParameters
        End Get
        Set(value As SpawnParameters)
            _SpawnParameters = value
        End Set
    End Property

    Friend Property CustomMethodResult As ICustomMethodResult
        Get
            Return _CustomMethodResult
        End Get
        Set(value As ICustomMethodResult)
            _CustomMethodResult = value
        End Set
    End Property

    Friend Property IsCloseOnSave As Boolean
        Get
            Return _IsCloseOnSave
        End Get
        Set(value As Boolean)
            _IsCloseOnSave = value
        End Set
    End Property

    Friend Property IsResetOnSave As Boolean
        Get
            Return _IsResetOnSave
        End Get
        Set(value As Boolean)
            _IsResetOnSave = value
        End Set
    End Property

#End Region

#Region "___ Properties: Friend / Internal _______________________________________________________________________________________________"


    ''' <summary>
    ''' Returned as Object, so ActiveControl, GetNextControl and SelectNextControl on it are
    ''' resolved late-bound at run time against the dialog form.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
        Get
            Return Me.DialogForm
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
    ''' True only when the focused control's Name is exactly "CancelButton"; it needs a focused
    ''' control, since Name is read from ActiveControl directly.
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            Return Me.Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    Friend ReadOnly Property CustomMethods As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property


#End Region

#Region "___ Methods: Constructor / Initialisation _______________________________________________________________________________________"


    Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)

        Me.SpawnParameters = spawnParameters

        ' Clearing IsInitialised and the abort state lets a repeated Initialise start clean;
        ' Refresh relies on IsInitialised being False to run PostInitialise once.
        Me.IsInitialised = False
        Me.ClearAbortAndClose()

        ' _____ These Settings Must Appear First _________________

        Me.DialogWidth = 620
        Me.DialogHeight = 516
        Me.ScreenName = "TaxGift_ToPerson.Editor"
        Me.ScreenTitle = "Gift Made"

        ' _____ Is User Allowed To Access The Screen? ___________

        If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
            ' A denied user returns here before any component is created, so the Try block and its
            ' critical-error report are never reached.
            Me.AccessDenied("User has Access Denied permission for TDO Submissions Security Group", "You do not have permission to access to this screen")
            Exit Sub
        End If

        ' _____ Instantiate Components ___________________________
        Try
            ' Each component is created only if absent, so a second Initialise reuses the existing
            ' instances and a new Controller is not built.
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            ' Controller's constructor reads config.Fields and config.BusinessLogic to attach its
            ' handlers, so it must be created after both of them.
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

            ' _____ User Runs The Below ___________

            _customMethods.Initialise()

        Catch e As ScreenDataException
            ' ScreenDataException carries parameter text and a user-facing message, which are
            ' passed on; any other exception is passed on its own.
            Me.SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)

        Catch ex As Exception
            Me.SetAbortAndClose(ex)

        Finally
            ' Reports a critical error whenever either Catch above (or code they called) set the
            ' abort flag that was cleared at the start of Initialise.
            If Me.IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try

    End Sub

#End Region

#Region "___ Methods: Public _____________________________________________________________________________________________________________"

    ''' <inheritdoc/>
    Public Overrides Sub ApplyInitialPermissions()
        ' Each field and its label get ApplyPermissionType, as do the save and delete buttons; the
        ' cancel button is not among them.
        With Me.Fields
            ' _____ Combo Boxes ______________________________________

            .CurrencyIDComboBox.ControlPermissions.ApplyPermissionType()
            .CurrencyIDComboBox_Label.ControlPermissions.ApplyPermissionType()

            ' _____ Text Boxes ______________________________________

            .GiftAmtTextBox.ControlPermissions.ApplyPermissionType()
            .GiftAmtTextBox_Label.ControlPermissions.ApplyPermissionType()
            .GiftDateDatePicker.ControlPermissions.ApplyPermissionType()
            .GiftDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
            .GiftDescTextBox.ControlPermissions.ApplyPermissionType()
            .GiftDescTextBox_Label.ControlPermissions.ApplyPermissionType()
            .GiftReasonTextTextBox.ControlPermissions.ApplyPermissionType()
            .GiftReasonTextTextBox_Label.ControlPermissions.ApplyPermissionType()
            .GiftToFromTextTextBox.ControlPermissions.ApplyPermissionType()
            .GiftToFromTextTextBox_Label.ControlPermissions.ApplyPermissionType()
            .OtherRelationshipTextTextBox.ControlPermissions.ApplyPermissionType()
            .OtherRelationshipTextTextBox_Label.ControlPermissions.ApplyPermissionType()
            .TaxRelationshipIDComboBox.ControlPermissions.ApplyPermissionType()
            .TaxRelationshipIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()
            .TSJTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()

            ' _____ Buttons _________________________________________
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
            .MainDeleteButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    ''' <inheritdoc/>
    Public Overrides Sub ShowScreen()

        ' The cached combo-box and record items are cleared while WFSV.IsSuppressEvents is True,
        ' and the flag is cleared again before Refresh runs.
        WFSV.IsSuppressEvents = True
        SCREENDATA.CacheItem = Nothing
        SCREENDATA.CurrencyIDComboBox_CACHEITEM = Nothing
        SCREENDATA.TaxRelationshipIDComboBox_CACHEITEM = Nothing
        SCREENDATA.TSJTypeIDComboBox_CACHEITEM = Nothing
        WFSV.IsSuppressEvents = False

        ' IsInitialised is still False here, since it only becomes True at the end of this method,
        ' so this Refresh always rebinds controls and runs PostInitialise.
        Me.Refresh()

        ' With the save button as the form's AcceptButton, pressing Enter clicks it, and
        ' Controller routes that click to BusinessLogic.MainSaveButton_Click.
        CType(DialogForm, Form).AcceptButton = Me.Fields.MainSaveButton.ButtonControl

        ' Initial values are applied after Refresh has bound the controls and before the screen is
        ' marked initialised.
        _dataBinder.SetControlInitialValues()

        Me.IsInitialised = True

    End Sub

    ''' <inheritdoc/>
    Public Overrides Sub Refresh()
        ' Controls are rebound when the screen is not yet initialised, the binder is dirty or the
        ' screen data is invalid; a later Refresh with a clean binder and valid data skips
        ' rebinding.
        Try
            ' _____ Rebind Data ______________________________________ 
            If Not Me.IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
                _dataBinder.RefreshControls()
            End If

            'User Interaction: Hide/ Show the Content of the Screen
            Me.IsContentShowing = True

            ' PostInitialise runs only on the Refresh made before initialisation completes.
            If Not Me.IsInitialised Then
                'Before Anything is Initialised On the Screen User Code: PostInitialise()
                CustomMethodResult = _customMethods.PostInitialise()
                If CustomMethodResult.HasMessage Then
                    ' A validation result shows an OK box and closes through ValidateAndClose; any
                    ' other message becomes a ScreenDataException, caught below and turned into
                    ' SetAbortAndClose.
                    If CustomMethodResult.IsValidation Then
                        MessageBoxHelper.ShowOK(CustomMethodResult.Message)
                        ValidateAndClose()
                    Else
                        Throw New ScreenDataException(CustomMethodResult)
                    End If
                    ' Either way, the rest of the refresh (permissions, subtitle, state and focus)
                    ' is skipped.
                    Exit Sub
                End If
            End If

            ' _____ Resetting Control Permissions ____________________

            BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.Refresh)

            ' _____ Always Required __________________________________
            Me.Fields.HeaderPanelSubTitleLabel.Caption = _dataBinder.GetScreenSubTitle()

            ' _____ Always Required __________________________________
            _businessLogic.RefreshState()

            SelectInitialControl()

            ' The main form's menu items are refreshed only when RENNONOR.IsRefreshMenuCount is
            ' set.
            If RENNONOR.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If
        Catch e As ScreenDataException
            Me.SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)

        Catch ex As Exception
            Me.SetAbortAndClose(ex)

        Finally
            ' Unlike Initialise, an abort here is reported only when IsNotValidation is also True.
            If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try

    End Sub

    ''' <inheritdoc/>
    Public Overrides Function GetScreenView() As LayoutPanel
        ' Delegates the layout to View, which builds a new panel on each call.
        Return _view.CreateScreen()
    End Function

    ''' <inheritdoc/>
    Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
        ' All key handling for the screen is delegated to BusinessLogic.
        _businessLogic.KeyDown(key)
    End Sub

    ''' <inheritdoc/>
    Public Overrides Sub SelectInitialControl()
        ' Focuses InitialControl if one was set; otherwise it falls back to the first tab stop on
        ' the dialog.
        If Me.InitialControl IsNot Nothing Then
            Me.InitialControl.Focus()
            Me.InitialControl.Select()
        Else
            SelectFirstControl()
        End If
    End Sub

    ''' <summary>
    ''' Walks in the given direction and skips controls whose TabStop is False by recursing,
    ''' counting steps in currentIndex. It returns Nothing when there is no next control or when the
    ''' step count passes limit. With the default limit of 50, starting at 0, the 51st step makes
    ''' currentIndex 51 and returns Nothing.
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
        currentIndex += 1
        If currentIndex > limit Then Return Nothing
        Dim newControl As Control = Me.Screen.GetNextControl(currentControl, isForward)
        If newControl IsNot Nothing AndAlso Not newControl.TabStop Then
            Return GetNextControl(newControl, isForward, currentIndex, limit)
        Else
            Return newControl
        End If
    End Function

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
        ' The three True arguments are tabStopOnly, nested and wrap for WinForms
        ' SelectNextControl, so selection skips non-tab-stops, enters containers and wraps past
        ' the last control.
        Me.Screen.SelectNextControl(currentControl, isForward, True, True, True)
    End Sub

    Friend Sub SelectFirstControl()
        ' Starting from the form itself with wrap enabled selects the first tab stop; a
        ' NonMaskedTextBox that receives focus then has ResetSelection called on it.
        Me.Screen.SelectNextControl(Me.Screen, True, True, True, True)
        If TypeOf Me.Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then CType(Me.Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
    End Sub

#End Region

End Class

#Region "___ Classes: Controller _________________________________________________________________________________________________________"

''' <summary>
''' Wires the delete, save and cancel buttons and each editable field's change event to the matching
''' BusinessLogic handler; Configuration builds one Controller per instance, so handlers are
''' attached once.
''' </summary>
Public Class Controller
    Public Sub New(config As Configuration)
        With config

            ' _____ AddHandler Statements: Main Screen _______________

            AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            ' _____ AddHandler Statements: Data Binder _______________

            AddHandler .Fields.CurrencyIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CurrencyIDComboBox_SelectedValueChanged
            AddHandler .Fields.GiftAmtTextBox.TextChanged, AddressOf .BusinessLogic.GiftAmtTextBox_TextChanged
            AddHandler .Fields.GiftDateDatePicker.ValueChanged, AddressOf .BusinessLogic.GiftDateDatePicker_ValueChanged
            AddHandler .Fields.GiftDescTextBox.TextChanged, AddressOf .BusinessLogic.GiftDescTextBox_TextChanged
            AddHandler .Fields.GiftReasonTextTextBox.TextChanged, AddressOf .BusinessLogic.GiftReasonTextTextBox_TextChanged
            AddHandler .Fields.GiftToFromTextTextBox.TextChanged, AddressOf .BusinessLogic.GiftToFromTextTextBox_TextChanged
            AddHandler .Fields.OtherRelationshipTextTextBox.TextChanged, AddressOf .BusinessLogic.OtherRelationshipTextTextBox_TextChanged
            AddHandler .Fields.TaxRelationshipIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TaxRelationshipIDComboBox_SelectedValueChanged
            AddHandler .Fields.TSJTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TSJTypeIDComboBox_SelectedValueChanged
        End With
    End Sub

End Class

#End Region

#Region "___ Structures: State ___________________________________________________________________________________________________________"

''' <summary>
''' Immutable set of six flags, settable only through the constructor; a default State has every
''' flag False.
''' </summary>
Public Structure State
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property InclSpouse_IsNo As Boolean
    Public ReadOnly Property TaxRelationshipID_IsNotOther As Boolean
    Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
    Public ReadOnly Property VersionNoEquals1 As Boolean

    Public Sub New(
                   ByVal Add As Boolean,
                   ByVal Edit As Boolean,
                   ByVal InclSpouse_IsNo As Boolean,
                   ByVal TaxRelationshipID_IsNotOther As Boolean,
                   ByVal TaxReturnStatusID_IsFinal As Boolean,
                   ByVal VersionNoEquals1 As Boolean
        )

        ' Read-only auto-properties are written through their implicit backing fields, which is
        ' allowed only inside the constructor.
        _Add = Add
        _Edit = Edit
        _InclSpouse_IsNo = InclSpouse_IsNo
        _TaxRelationshipID_IsNotOther = TaxRelationshipID_IsNotOther
        _TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
        _VersionNoEquals1 = VersionNoEquals1

        End Sub
End Structure

#End Region

End Namespace
