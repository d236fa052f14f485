' Sets up the itemized deduction expenses editor screen on top of the WinForms screen framework's
' base configuration, and creates and connects the objects behind it. Initialise builds the
' fields, custom methods, data binder, business logic, controller and view, and hands each one
' this configuration, so they reach one another through its properties. ShowScreen clears cached
' data and both expense grids, then calls Refresh, which rebinds controls, reloads the grids,
' applies permissions and state, and sets focus. Controller routes button, grid and combo box
' events to BusinessLogic handlers, and State holds a fixed set of flags describing the screen's
' mode.
#Region " Imports "

Imports RalnoRo.WinForms


Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Enums

#End Region


Namespace TaxReturn_Expenses.Editor

Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region " Private/Public Fields (Instance) "

    ''' <summary>
    ''' Initialise creates each of these once and passes this configuration to each one, which uses
    ''' it to reach the others through the Friend properties.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller


    Private _customMethods As CustomMethods


    ''' <summary>
    ''' Initialise sets this from the caller's parameters by casting them to this screen's own
    ''' SpawnParameters type.
    ''' </summary>
    Private _SpawnParameters As SpawnParameters
    Private _CustomMethodResult As Common.Structures.ICustomMethodResult
    Private _IsCloseOnSave As Boolean = False
    Private _IsResetOnSave As Boolean = False

#End Region


#Region " Properties "

    Public Property SpawnParameters() As SpawnParameters
        Get
            Return _SpawnParameters
        End Get
        Set(value As SpawnParameters)
            _SpawnParameters = value
        End Set
    End Property

    Friend Property CustomMethodResult() As TELRAREL.Common.Structures.ICustomMethodResult
        Get
            Return _CustomMethodResult
        End Get
        Set(ByVal value As TELRAREL.Common.Structures.ICustomMethodResult)
            _CustomMethodResult = value
        End Set
    End Property

    ''' <summary>
    ''' ShowScreen resets this to False each time the screen is shown; IsResetOnSave is not reset
    ''' there.
    ''' </summary>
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

    ''' <summary>
    ''' The dialog form is typed as Object, so members such as ActiveControl and SelectNextControl
    ''' are resolved by late binding at run time.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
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

    Friend ReadOnly Property Fields As Fields
        Get
            Return _fields
        End Get
    End Property

    ''' <summary>
    ''' True only when the focused control's Name is exactly the text CancelButton; any control with
    ''' another name gives False.
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            Return Me.Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    Friend ReadOnly Property CustomMethods() As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property

#End Region

#Region " Public Methods (Class) "

#Region " Core Implementation of ConfigurationBase "

    Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
        ' The cast runs before the Try block, so spawn parameters of another type throw here
        ' without the abort handling below.
        Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

        ' This is reset so that the first Refresh called from ShowScreen rebinds every control,
        ' whatever the dirty state.
        Me.IsInitialised = False
        Me.ClearAbortAndClose()

        Me.DialogWidth = 820
        Me.DialogHeight = 653
        Me.ScreenName = "TaxReturn_Expenses.Editor"
        Me.ScreenTitle = "Itemized Deduction Expenses"

        ' The permission check runs only when the current user's debug flag is set; a denial exits
        ' before the Try block, so the Finally critical-error report is not reached from this
        ' path.
        If RalnoRo.WinForms.Settings.WFSV.CurrentUser.AccessDeniedDebugMode = True Then
            If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
                Me.AccessDenied("User has Access Denied permission for " & "TDO Submissions" & " Security Group", "You do not have permission to access to this screen", "Initialise")
                Exit Sub
            End If
        End If

        Try
            ' Fields is built first, and BusinessLogic before Controller, because the Controller
            ' constructor reads both to attach event handlers. Because of the Is Nothing checks, a
            ' repeated Initialise keeps the existing instances.
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)

            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)

            ' View is created last; GetScreenView later asks it to build the layout panel.
            If _view Is Nothing Then _view = New View(Me)

            ' This runs only after every collaborator exists, so the custom methods may use any of
            ' them.
            _customMethods.Initialise()

        Catch ex As TELRAREL.Common.Structures.ScreenDataException
            ' A screen data error passes its own message, parameter text and user message; any
            ' other exception is recorded with the defaults.
            Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_Expenses\TaxReturn_Expenses.Editor\Configuration.vb", NameOf(Initialise))
        Catch ex As Exception
            Me.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_Expenses\TaxReturn_Expenses.Editor\Configuration.vb", NameOf(Initialise))
        Finally
            ' An abort set by either Catch block is reported here as a critical screen error.
            If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the configured permission type to the two answer combo boxes, their labels, the two
    ''' add buttons and the save button; the cancel button and the grids are not handled here.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

        With Me.Fields

            .NonUSExpenseYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            .NonUSExpenseYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .USExpenseYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            .USExpenseYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .Main_AddTaxExpense_USExpenseButton.ControlPermissions.ApplyPermissionType()
            .Main_AddTaxExpense_NonUSExpenseButton.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With

    End Sub

    Public Overrides Sub ShowScreen()

        ' Events are suppressed while the cached items and grids are cleared, so the
        ' SelectedValueChanged handlers wired by Controller do not fire during this reset.
        WFSV.IsSuppressEvents = True

        SCREENDATA.CacheItem = Nothing


        SCREENDATA.NonUSExpenseYNAnswerIDComboBox_CACHEITEM = Nothing

        SCREENDATA.USExpenseYNAnswerIDComboBox_CACHEITEM = Nothing


        TaxExpense_NonUSGrid_DATA.CacheItem = Nothing
        Me.Fields.TaxExpense_NonUSGrid.Clear()
        TaxExpense_USGrid_DATA.CacheItem = Nothing
        Me.Fields.TaxExpense_USGrid.Clear()
        WFSV.IsSuppressEvents = False

        ' IsInitialised is still False at this point, so Refresh rebinds every control from the
        ' data.
        Me.Refresh()
        ' Pressing Enter in the dialog then triggers the save button.
        DirectCast(Me.DialogForm, System.Windows.Forms.Form).AcceptButton = Me.Fields.MainSaveButton.ButtonControl
        Me.DataBinder.SetControlInitialValues()

        Me.IsCloseOnSave = False

        ' Set last: from now on Refresh rebinds controls only when the binder is dirty or the
        ' screen data is invalid.
        Me.IsInitialised = True

    End Sub

    ''' <summary>
    ''' Rebinds controls when needed, reloads both grids, then applies permissions, state and focus;
    ''' it stops early if the grid refresh set the abort flag.
    ''' </summary>
    Public Overrides Sub Refresh()

        Try

            If Not Me.IsInitialised OrElse Me.DataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then Me.DataBinder.RefreshControls()

            ' The flag is set just before the test, so the grid refresh runs on every call.
            Me.IsContentShowing = True

            If Me.IsContentShowing Then
                Me.BusinessLogic.RefreshGrids_MainTab(Nothing, Nothing)
            End If

            ' If loading the grids aborted the screen, the permissions, state and focus steps are
            ' skipped.
            If Me.IsAbortAndClose Then Exit Sub

            Me.BusinessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.DataChanged)
            Me.BusinessLogic.RefreshState()

            Me.SelectInitialControl()

            ' Menu counts are refreshed only when the shared flag requests it.
            If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

        Catch ex As TELRAREL.Common.Structures.ScreenDataException

            Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_Expenses\TaxReturn_Expenses.Editor\Configuration.vb", NameOf(Refresh))
        Catch ex As Exception

            Me.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_Expenses\TaxReturn_Expenses.Editor\Configuration.vb", NameOf(Refresh))
        Finally

            ' Unlike Initialise, the critical error is raised only when IsNotValidation is also
            ' True; an abort while IsNotValidation is False is not reported here.
            If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then MainForm.ScreenCriticalError(Me)

        End Try

    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen
    End Function

    Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    ''' <summary>
    ''' Focuses and selects an explicitly set initial control if there is one; otherwise it falls
    ''' back to the first tab stop.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()

        If Me.InitialControl IsNot Nothing Then

            Me.InitialControl.Focus()
            Me.InitialControl.Select()

        Else
            Me.SelectFirstControl()

        End If

    End Sub

    ''' <summary>
    ''' Walks the dialog's tab order from currentControl, calling itself once for each control whose
    ''' TabStop is False. currentIndex counts the calls: with the default limit of 50, the first
    ''' call raises it to 1 and the 51st call returns Nothing, so a cycle of non-tab-stop controls
    ''' cannot recurse forever. It also returns Nothing when the form finds no next control.
    ''' </summary>
    Friend Function GetNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As System.Windows.Forms.Control

        currentIndex += 1

        If currentIndex > limit Then Return Nothing

        Dim control As System.Windows.Forms.Control = Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

        If control IsNot Nothing AndAlso Not control.TabStop Then
            Return GetNextControl(control, isForward, currentIndex, limit)
        Else
            Return control
        End If

    End Function

    Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean)

        ' Unlike GetNextControl, this lets the form choose the next tab stop, searching nested
        ' containers and wrapping from the last control back to the first.
        Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

    End Sub

    Friend Sub SelectFirstControl()

        ' Starting from the form itself and moving forward with wrap on, this selects the first
        ' tab-stop control in tab order.
        Me.Screen.SelectNextControl(Screen, True, True, True, True)

#Disable Warning BC42016 ' Conversion from 'Object' to 'RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox' may be null.
        ' If the focused control is a NonMaskedTextBox, its own method resets its text selection.
        If TypeOf Me.Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then CType(Me.Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
#Enable Warning BC42016 ' Conversion from 'Object' to 'RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox' may be null.
    End Sub

#End Region

#End Region

End Class

#Region " Screen State Structure "

''' <summary>
''' A fixed snapshot of eight mode flags that only the constructor sets; a default State has every
''' flag False.
''' </summary>
Public Structure State

    Private _Add As Boolean
    Private _Edit As Boolean
    Private _HasNoTaxExpense_NonUS As Boolean
    Private _HasNoTaxExpense_US As Boolean
    Private _IsNotValidNationality As Boolean
    Private _NonUSExpenseYNAnswerID_IsNotYes As Boolean
    Private _TaxReturnStatusID_IsFinal As Boolean
    Private _USExpenseYNAnswerID_IsNotYes As Boolean



    Public ReadOnly Property Add() As Boolean
        Get
            Return _Add
        End Get
    End Property

    Public ReadOnly Property Edit() As Boolean
        Get
            Return _Edit
        End Get
    End Property

    Public ReadOnly Property HasNoTaxExpense_NonUS() As Boolean
        Get
            Return _HasNoTaxExpense_NonUS
        End Get
    End Property

    Public ReadOnly Property HasNoTaxExpense_US() As Boolean
        Get
            Return _HasNoTaxExpense_US
        End Get
    End Property

    Public ReadOnly Property IsNotValidNationality() As Boolean
        Get
            Return _IsNotValidNationality
        End Get
    End Property

    Public ReadOnly Property NonUSExpenseYNAnswerID_IsNotYes() As Boolean
        Get
            Return _NonUSExpenseYNAnswerID_IsNotYes
        End Get
    End Property

    Public ReadOnly Property TaxReturnStatusID_IsFinal() As Boolean
        Get
            Return _TaxReturnStatusID_IsFinal
        End Get
    End Property

    Public ReadOnly Property USExpenseYNAnswerID_IsNotYes() As Boolean
        Get
            Return _USExpenseYNAnswerID_IsNotYes
        End Get
    End Property

    ''' <summary>
    ''' All arguments are positional Booleans, so callers must keep this exact order; swapping two
    ''' of them still compiles.
    ''' </summary>
    Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal HasNoTaxExpense_NonUS As Boolean, ByVal HasNoTaxExpense_US As Boolean, ByVal IsNotValidNationality As Boolean, ByVal NonUSExpenseYNAnswerID_IsNotYes As Boolean, ByVal TaxReturnStatusID_IsFinal As Boolean, ByVal USExpenseYNAnswerID_IsNotYes As Boolean)

        _Add = Add
        _Edit = Edit
        _HasNoTaxExpense_NonUS = HasNoTaxExpense_NonUS
        _HasNoTaxExpense_US = HasNoTaxExpense_US
        _IsNotValidNationality = IsNotValidNationality
        _NonUSExpenseYNAnswerID_IsNotYes = NonUSExpenseYNAnswerID_IsNotYes
        _TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
        _USExpenseYNAnswerID_IsNotYes = USExpenseYNAnswerID_IsNotYes

    End Sub

End Structure
#End Region

#Region " Controller "

''' <summary>
''' Connects screen control events to BusinessLogic handlers once, when it is constructed.
''' </summary>
Public Class Controller

    Public Sub New(config As Configuration)

        ' Each handler is bound to the BusinessLogic instance that exists at this moment, so
        ' Initialise must create it before the Controller; no handler is removed in this class.
        With config

            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.Main_AddTaxExpense_USExpenseButton.Click, AddressOf .BusinessLogic.MAIN_ADDTAXEXPENSE_USEXPENSEBUTTON_Click
            AddHandler .Fields.Main_AddTaxExpense_NonUSExpenseButton.Click, AddressOf .BusinessLogic.MAIN_ADDTAXEXPENSE_NONUSEXPENSEBUTTON_Click
            ' Each grid sends its button clicks and its row double-clicks to separate handlers.
            AddHandler .Fields.TaxExpense_NonUSGrid.ButtonClick, AddressOf .BusinessLogic.TaxExpense_NonUSGrid_ButtonClick
            AddHandler .Fields.TaxExpense_NonUSGrid.RowDoubleClick, AddressOf .BusinessLogic.TaxExpense_NonUSGrid_RowDoubleClick
            AddHandler .Fields.TaxExpense_USGrid.ButtonClick, AddressOf .BusinessLogic.TaxExpense_USGrid_ButtonClick
            AddHandler .Fields.TaxExpense_USGrid.RowDoubleClick, AddressOf .BusinessLogic.TaxExpense_USGrid_RowDoubleClick
            ' Both combo box handlers fire on SelectedValueChanged, which is why ShowScreen
            ' suppresses events while it clears their cached items.
            AddHandler .Fields.NonUSExpenseYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.NonUSExpenseYNAnswerIDComboBox_SelectedValueChanged
            AddHandler .Fields.USExpenseYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.USExpenseYNAnswerIDComboBox_SelectedValueChanged

        End With

    End Sub

End Class

#End Region

End Namespace
