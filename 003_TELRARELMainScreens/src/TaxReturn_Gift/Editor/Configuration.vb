' Drives the Gifts & Inheritance editor dialog and connects its user events to business logic.
' Configuration gives its own instance to each collaborator (Fields, CustomMethods, DataBinder,
' BusinessLogic, Controller, View) and runs the screen's lifecycle. Initialise must run first,
' because ShowScreen, Refresh and GetScreenView use the objects it creates. ShowScreen clears the
' cached data and grids, then calls Refresh, which rebinds controls, reloads the three gift grids
' and reapplies permissions and state. State is an immutable set of flags built by its
' constructor. Controller's constructor routes button, grid and combo box events to BusinessLogic
' handlers.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main.Screens.My_My_Clients_Grid
Imports TELRAREL.Main.TaxReturn_Gift
Imports System.ComponentModel
Imports System.Windows.Forms

Namespace TaxReturn_Gift.Editor
    ''' <summary>
    ''' Holds this screen's collaborators and the flags they share, and overrides the base lifecycle
    ''' hooks called by the screen framework.
    ''' </summary>
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        ''' <summary>
        ''' Each collaborator stays Nothing until Initialise creates it, and is then reused on later
        ''' Initialise calls.
        ''' </summary>
        Private _View As View
        Private _DataBinder As DataBinder
        Private _BusinessLogic As BusinessLogic
        Private _Controller As Controller
        Private _CustomMethods As CustomMethods

        Public Sub New() : End Sub

        Public Property SpawnParameters As SpawnParameters
        Friend Property CustomMethodResult As ICustomMethodResult
        ''' <summary>
        ''' ShowScreen sets this back to False each time the screen is shown, so a close-on-save
        ''' request lasts only for the current showing.
        ''' </summary>
        Friend Property IsCloseOnSave As Boolean = False
        Friend Property IsResetOnSave As Boolean = False

        ''' <summary>
        ''' Declared As Object, so calls such as ActiveControl, GetNextControl and SelectNextControl
        ''' on it are late-bound and are resolved at run time against the base DialogForm.
        ''' </summary>
        Friend ReadOnly Property Screen As Object
            Get
                Return MyBase.DialogForm
            End Get
        End Property
        Friend ReadOnly Property BusinessLogic As BusinessLogic
            Get
                Return _BusinessLogic
            End Get
        End Property
        Friend ReadOnly Property DataBinder As DataBinder
            Get
                Return _DataBinder
            End Get
        End Property
        ''' <summary>
        ''' Casts the base class's _Fields to this screen's Fields type. It is Nothing until
        ''' Initialise has run.
        ''' </summary>
        Friend ReadOnly Property Fields As Fields
            Get
                Return CType(_Fields, Fields)
            End Get
        End Property

        ''' <summary>
        ''' Compares the Name of the currently focused control with "CancelButton". It expects the
        ''' screen to have an active control.
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return (Me.Screen.ActiveControl.Name = "CancelButton")
            End Get
        End Property

        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _CustomMethods
            End Get
        End Property

        ''' <summary>
        ''' Clears the initialised and abort flags first, so a repeated call starts from a clean
        ''' state before it sizes the dialog, checks permissions and creates collaborators.
        ''' </summary>
        Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
            MyBase.IsInitialised = False
            MyBase.ClearAbortAndClose()

            REM Form Details
            MyBase.DialogWidth = 1020
            MyBase.DialogHeight = 1031
            MyBase.ScreenName = "TaxReturn_Gift.Editor"
            MyBase.ScreenTitle = "Gifts & Inheritance"

            REM Access Denied...
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = PermissionType.AccessDenied Then MyBase.AccessDenied($"User has Access Denied permission for TDO Submissions Security Group", $"You do not have permission to access to this screen")
            ' When access is denied, the method returns here before the Try block. No collaborator
            ' is created and the Finally below does not run.
            If MyBase.IsAbortAndClose Then Exit Sub

            Try
                REM Lazy Initialisation Pattern.
                If _Fields Is Nothing Then _Fields = New Fields(Me)
                ' Order matters: Fields comes first because the others are built from the
                ' configuration. Controller is built after Fields and BusinessLogic because its
                ' constructor attaches BusinessLogic handlers to Fields events. The Is Nothing
                ' checks ensure that a second Initialise attaches no handlers twice.
                If _CustomMethods Is Nothing Then _CustomMethods = New CustomMethods(Me)
                If _DataBinder Is Nothing Then _DataBinder = New DataBinder(Me)
                If _BusinessLogic Is Nothing Then _BusinessLogic = New BusinessLogic(Me)
                If _Controller Is Nothing Then _Controller = New Controller(Me)
                If _View Is Nothing Then _View = New View(Me)

                ' Runs only after every collaborator exists, so custom initialisation can reach
                ' any of them.
                _CustomMethods.Initialise()

            Catch ex As ScreenDataException
                ' A ScreenDataException passes its parameter text and user-facing message on to
                ' the abort. Any other exception uses the overload that takes only the exception.
                MyBase.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                MyBase.SetAbortAndClose(ex)

            Finally
                ' The Finally also runs on success, but reports a critical error only when an
                ' abort was flagged inside the Try block.
                If MyBase.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)

            End Try
        End Sub
        ''' <summary>
        ''' Applies permissions to the three Yes/No combo boxes and their labels, the three add
        ''' buttons and the save button. The cancel button and the grids are left out.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Me.Fields
                REM Tab 1001
                .GivenGiftYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .GivenGiftYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .ReceivedCorporateGiftYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .ReceivedCorporateGiftYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .ReceivedGiftYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .ReceivedGiftYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .Main_AddTaxGift_FromCorpButton.ControlPermissions.ApplyPermissionType()
                .Main_AddTaxGift_FromPersonButton.ControlPermissions.ApplyPermissionType()
                .Main_AddTaxGift_ToPersonButton.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With
        End Sub
        ''' <summary>
        ''' Clears the screen-level and per-combo cache items and empties all three grids while
        ''' WFSV.IsSuppressEvents is True, then turns suppression off before Refresh.
        ''' </summary>
        Public Overrides Sub ShowScreen()
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            SCREENDATA.GivenGiftYNAnswerIDComboBox_CACHEITEM = Nothing
            SCREENDATA.ReceivedCorporateGiftYNAnswerIDComboBox_CACHEITEM = Nothing
            SCREENDATA.ReceivedGiftYNAnswerIDComboBox_CACHEITEM = Nothing
            TaxGift_FromCorpGrid_DATA.CacheItem = Nothing
            Me.Fields.TaxGift_FromCorpGrid.Clear()
            TaxGift_FromPersonGrid_DATA.CacheItem = Nothing
            Me.Fields.TaxGift_FromPersonGrid.Clear()
            TaxGift_ToPersonGrid_DATA.CacheItem = Nothing
            Me.Fields.TaxGift_ToPersonGrid.Clear()

            WFSV.IsSuppressEvents = False

            ' Initialise set IsInitialised to False and it is only set True below, so this first
            ' Refresh always calls DataBinder.RefreshControls.
            Me.Refresh()

            REM Set Defult Save Button.
            MyBase.DialogForm.AcceptButton = Me.Fields.MainSaveButton.ButtonControl

            REM Bind the Form's Controls
            Me.DataBinder.SetControlInitialValues()

            IsCloseOnSave = False
            ' Set last, so that later Refresh calls can skip rebinding when the data is clean and
            ' valid.
            MyBase.IsInitialised = True

        End Sub
        ''' <summary>
        ''' Rebinds the controls only when the screen is not yet initialised, the binder is dirty or
        ''' SCREENDATA fails validation. For example, after a first show with clean, valid data, a
        ''' later Refresh skips RefreshControls and only reloads the grids, permissions and state.
        ''' </summary>
        Public Overrides Sub Refresh()

            Try
                If Not Me.IsInitialised _
                OrElse Me.DataBinder.IsDirty _
                OrElse (Not SCREENDATA.IsValid()) Then
                    DataBinder.RefreshControls()
                End If
                ' Because this is set True just before the check, the grids are reloaded on every
                ' Refresh.
                MyBase.IsContentShowing = True

                If MyBase.IsContentShowing Then
                    BusinessLogic.RefreshGrids_MainTab(Nothing, Nothing)
                End If

                ' A grid reload can flag an abort. Stopping here avoids applying permissions and
                ' state to a screen that is closing.
                If MyBase.IsAbortAndClose Then Exit Sub

                REM ReFresh Control Permissions based on State.
                BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.Screen, Nothing)

                REM Set State and Enabled/Visibility of Buttons
                BusinessLogic.RefreshState()

                SelectInitialControl()

                REM Refresh Title of Menu Items
                If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

            Catch ex As ScreenDataException
                MyBase.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                MyBase.SetAbortAndClose(ex)

            Finally
                ' An abort raised while IsNotValidation is False does not escalate to a critical
                ' error here.
                If MyBase.IsAbortAndClose AndAlso MyBase.IsNotValidation Then MainForm.ScreenCriticalError(Me)

            End Try
        End Sub
        ''' <summary>
        ''' Needs Initialise to have created _View first.
        ''' </summary>
        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            Return _View.CreateScreen()
        End Function
        Public Overrides Sub KeyDown(key As KeyEventArgs)
            REM Keys and Events that apply to the form as a whole irrespective of which tab page is selected.
            BusinessLogic.KeyDown(key)
        End Sub
        ''' <summary>
        ''' An explicit InitialControl wins. Otherwise focus goes to the first control in tab order.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            REM Select the first control on the active tabpage.
            If Not MyBase.InitialControl Is Nothing Then
                MyBase.InitialControl.Focus()
                MyBase.InitialControl.[Select]()
            Else
                Me.SelectFirstControl()
            End If
        End Sub
        ''' <summary>
        ''' Walks the tab order, skipping controls whose TabStop is False, by calling itself with
        ''' currentIndex plus one. With the default limit of 50, the 51st call returns Nothing, so
        ''' at most 50 controls are examined. It also returns Nothing when the screen has no next
        ''' control.
        ''' </summary>
        Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
            currentIndex += 1
            If currentIndex > limit Then
                Return Nothing
            Else
                Dim nextControl As Control = Me.Screen.GetNextControl(currentControl, isForward)
                REM Recursion: Goto next control if current control is not Tabstop (Textbox IsReadonly & Label etc)
                If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then Return GetNextControl(nextControl, isForward, currentIndex, limit)
                Return nextControl
            End If
        End Function
        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            ' The three True arguments mean: stop only on tab-stop controls, include nested
            ' containers, and wrap past the last control.
            Me.Screen.SelectNextControl(currentControl, isForward, True, True, True)
        End Sub
        Friend Sub SelectFirstControl()
            ' Passing the screen itself as the start makes the search begin at the top of the tab
            ' order.
            Me.Screen.SelectNextControl(Me.Screen, True, True, True, True)
            REM Select the first character of text in the TextBox if control is of type TextBox.
            If TypeOf Me.Screen.ActiveControl Is NonMaskedTextBox Then CType(Me.Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
        End Sub


    End Class

    ''' <summary>
    ''' A snapshot of the conditions that drive titles, labels and control state. Its values are
    ''' fixed by the constructor. Several flags have negative meaning, so True means the answer is
    ''' not Yes, or that the list is empty.
    ''' </summary>
    Public Structure State
        Public Sub New(Add As Boolean, Edit As Boolean, GivenGiftYNAnswerID_IsNotYes As Boolean, HasNoTaxGift_FromCorp As Boolean, HasNoTaxGift_FromPerson As Boolean, HasNoTaxGift_ToPerson As Boolean, IsNotValidNationality As Boolean, ReceivedCorporateGiftYNAnswerID_IsNotYes As Boolean, ReceivedGiftYNAnswerID_IsNotYes As Boolean, TaxReturnStatusID_IsFinal As Boolean)
            _Add = Add
            _Edit = Edit
            _GivenGiftYNAnswerID_IsNotYes = GivenGiftYNAnswerID_IsNotYes
            _HasNoTaxGift_FromCorp = HasNoTaxGift_FromCorp
            _HasNoTaxGift_FromPerson = HasNoTaxGift_FromPerson
            _HasNoTaxGift_ToPerson = HasNoTaxGift_ToPerson
            _IsNotValidNationality = IsNotValidNationality
            _ReceivedCorporateGiftYNAnswerID_IsNotYes = ReceivedCorporateGiftYNAnswerID_IsNotYes
            _ReceivedGiftYNAnswerID_IsNotYes = ReceivedGiftYNAnswerID_IsNotYes
            _TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
        End Sub
        Private _Add As Boolean
        Private _Edit As Boolean
        Private _GivenGiftYNAnswerID_IsNotYes As Boolean
        Private _HasNoTaxGift_FromCorp As Boolean
        Private _HasNoTaxGift_FromPerson As Boolean
        Private _HasNoTaxGift_ToPerson As Boolean
        Private _IsNotValidNationality As Boolean
        Private _ReceivedCorporateGiftYNAnswerID_IsNotYes As Boolean
        Private _ReceivedGiftYNAnswerID_IsNotYes As Boolean
        Private _TaxReturnStatusID_IsFinal As Boolean
        '===============
        ' READ 
        '===============
        REM conditions that affect screen titles, labels, ds 
        Public ReadOnly Property Add As Boolean
            Get
                Return _Add
            End Get
        End Property
        Public ReadOnly Property Edit As Boolean
            Get
                Return _Edit
            End Get
        End Property
        Public ReadOnly Property GivenGiftYNAnswerID_IsNotYes As Boolean
            Get
                Return _GivenGiftYNAnswerID_IsNotYes
            End Get
        End Property

        Public ReadOnly Property HasNoTaxGift_FromCorp As Boolean
            Get
                Return _HasNoTaxGift_FromCorp
            End Get
        End Property

        Public ReadOnly Property HasNoTaxGift_FromPerson As Boolean
            Get
                Return _HasNoTaxGift_FromPerson
            End Get
        End Property

        Public ReadOnly Property HasNoTaxGift_ToPerson As Boolean
            Get
                Return _HasNoTaxGift_ToPerson
            End Get
        End Property

        Public ReadOnly Property IsNotValidNationality As Boolean
            Get
                Return _IsNotValidNationality
            End Get
        End Property

        Public ReadOnly Property ReceivedCorporateGiftYNAnswerID_IsNotYes As Boolean
            Get
                Return _ReceivedCorporateGiftYNAnswerID_IsNotYes
            End Get
        End Property

        Public ReadOnly Property ReceivedGiftYNAnswerID_IsNotYes As Boolean
            Get
                Return _ReceivedGiftYNAnswerID_IsNotYes
            End Get
        End Property

        Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
            Get
                Return _TaxReturnStatusID_IsFinal
            End Get
        End Property
    End Structure

    ''' <summary>
    ''' Every subscription is made in the constructor. Configuration builds this object only while
    ''' _Controller is Nothing, so each handler is attached once per Configuration.
    ''' </summary>
    Public Class Controller
        Public Sub New(config As Configuration)
            With config
                ' Save and Cancel clicks go to BusinessLogic. Each add button has its own handler.
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click

                REM Tabs

                REM MAIN_CancelButton
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                REM Main_AddTaxGift_FromCorpButton
                AddHandler .Fields.Main_AddTaxGift_FromCorpButton.Click, AddressOf .BusinessLogic.MAIN_ADDTAXGIFT_FROMCORPBUTTON_Click
                REM Main_AddTaxGift_FromPersonButton
                AddHandler .Fields.Main_AddTaxGift_FromPersonButton.Click, AddressOf .BusinessLogic.MAIN_ADDTAXGIFT_FROMPERSONBUTTON_Click
                REM Main_AddTaxGift_ToPersonButton
                AddHandler .Fields.Main_AddTaxGift_ToPersonButton.Click, AddressOf .BusinessLogic.MAIN_ADDTAXGIFT_TOPERSONBUTTON_Click

                REM TaxGift_FromCorpGrid
                AddHandler .Fields.TaxGift_FromCorpGrid.ButtonClick, AddressOf .BusinessLogic.TaxGift_FromCorpGrid_ButtonClick
                ' Each grid routes both its button clicks and row double-clicks to handlers
                ' specific to that grid.
                AddHandler .Fields.TaxGift_FromCorpGrid.RowDoubleClick, AddressOf .BusinessLogic.TaxGift_FromCorpGrid_RowDoubleClick
                REM TaxGift_FromPersonGrid
                AddHandler .Fields.TaxGift_FromPersonGrid.ButtonClick, AddressOf .BusinessLogic.TaxGift_FromPersonGrid_ButtonClick
                AddHandler .Fields.TaxGift_FromPersonGrid.RowDoubleClick, AddressOf .BusinessLogic.TaxGift_FromPersonGrid_RowDoubleClick
                REM TaxGift_ToPersonGrid
                AddHandler .Fields.TaxGift_ToPersonGrid.ButtonClick, AddressOf .BusinessLogic.TaxGift_ToPersonGrid_ButtonClick
                AddHandler .Fields.TaxGift_ToPersonGrid.RowDoubleClick, AddressOf .BusinessLogic.TaxGift_ToPersonGrid_RowDoubleClick

                REM  Main
                REM GivenGiftYNAnswerIDComboBox
                AddHandler .Fields.GivenGiftYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.GivenGiftYNAnswerIDComboBox_SelectedValueChanged
                REM ReceivedCorporateGiftYNAnswerIDComboBox
                AddHandler .Fields.ReceivedCorporateGiftYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ReceivedCorporateGiftYNAnswerIDComboBox_SelectedValueChanged
                REM ReceivedGiftYNAnswerIDComboBox
                AddHandler .Fields.ReceivedGiftYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ReceivedGiftYNAnswerIDComboBox_SelectedValueChanged
            End With
        End Sub
    End Class
End Namespace
