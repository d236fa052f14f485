' Configures and drives an ISA editor dialog for one tax return. Initialise checks the "TDO
' Submissions" permission and then builds the helper objects once, in the order Fields,
' DataBinder, BusinessLogic, Controller, View, handing each this configuration. ShowScreen clears
' cached screen data, and Refresh then reloads controls through the DataBinder when needed,
' refreshes permissions and state through BusinessLogic, and sets focus. Every failure during
' setup or refresh goes through SetAbortAndClose, and the Finally blocks report it to the main
' form. The State structure carries fixed flags describing the record and the current mode.
Option Explicit On

Imports System.Linq.Expressions

Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Constants
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Base

Namespace TaxReturn_ISA.Editor
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    'These controls are always part of the Layout Panel
    Private _view As View
    ''' <summary>
    ''' Created once in Initialise and reused on later calls; Refresh uses _dataBinder and
    ''' _businessLogic without a Nothing check, so it depends on Initialise having built them.
    ''' </summary>
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    ''' <summary>
    ''' Assigned at the top of Initialise by casting the incoming parameters; on first load,
    ''' DataBinder.RefreshControls copies its TaxReturnID into Fields.
    ''' </summary>
    Public Property SpawnParameters As SpawnParameters

    ''' <summary>
    ''' Defaults mean that after a save the dialog closes and is not reset.
    ''' </summary>
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

    '----------------------------------------------------------------------------------------------------
    '                                  Code References for Screen Objects
    '----------------------------------------------------------------------------------------------------
    Friend ReadOnly Property Screen As Object
        Get
            ' Returns DialogForm typed as Object, so members used on it such as ActiveControl,
            ' GetNextControl and SelectNextControl are late bound and resolved at run time.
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
            ' Returns the field that Initialise fills; it is Nothing until then, so
            ' ApplyInitialPermissions and the Controller constructor must run after it is built.
            Return _fields
        End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            ' True only when the focused control's Name equals "CancelButton" exactly, using VB's
            ' default binary, case-sensitive string comparison.
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    '----------------------------------------------------------------------------------------------------
    '                                    Screen Life Cycle Events
    '----------------------------------------------------------------------------------------------------
    Public Overrides Sub Initialise(parameters As Interfaces.ISpawnParameters)

        ' Initializes the screen controls to the appropriate values
        ' Examines the passed in ScreenSpawnParameter-derived object

        Me.SpawnParameters = CType(parameters, SpawnParameters)

        '-------------------------------------------------------------------------------------------
        '                          SET REQUIRED ELEMENTS OF BASE CONFIGURATION
        '-------------------------------------------------------------------------------------------
        IsInitialised = False

        ' Clears any abort flag left by an earlier run, so the Finally check below reacts only to
        ' failures in this call.
        ClearAbortAndClose()

        ' The dialog is sized at 620 by 400.
        DialogWidth = 620
        DialogHeight = 400
        ScreenName = "TaxReturn_ISA.Editor"
        ScreenTitle = "ISA"

        '***** SCREEN LEVEL PERMISSIONS *****

        Const SCREEN_SECURITYGROUPCODE As String = "TDO Submissions"

        'This screen is a Data Management Screen

        If WFSV.CurrentUser.SecurityContext.GetPermissionType(SCREEN_SECURITYGROUPCODE) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then

            ' Returning here skips building any helper and leaves IsInitialised False.
            AccessDenied(message:=$"User has Access Denied permission for {SCREEN_SECURITYGROUPCODE} Security Group")
            Exit Sub

        End If

        '-------------------------------------------------------------------------------------------
        '                          END - SET REQUIRED ELEMENTS OF BASE CONFIGURATION
        '-------------------------------------------------------------------------------------------

        Try

            '-------------------------------------------------------------------------------------------
            '                          Load the Screen Fields (Labels and Control References)
            '-------------------------------------------------------------------------------------------
            If _fields Is Nothing Then

                ' Fields is built first because later constructors receive Me and reach controls
                ' through it.
                _fields = New Fields(Me)

            End If
            '-------------------------------------------------------------------------------------------

            If _dataBinder Is Nothing Then

                _dataBinder = New DataBinder(Me)

            End If
            '-------------------------------------------------------------------------------------------

            If _businessLogic Is Nothing Then

                _businessLogic = New BusinessLogic(Me)

            End If
            '-------------------------------------------------------------------------------------------

            If _controller Is Nothing Then

                ' The Controller attaches Fields control events to BusinessLogic methods, so
                ' Fields and BusinessLogic must both exist before this line.
                _controller = New Controller(Me)

            End If
            '-------------------------------------------------------------------------------------------

            If _view Is Nothing Then

                ' The View is built last; GetScreenView asks it for the layout panel.
                _view = New View(Me)

            End If
            '-------------------------------------------------------------------------------------------

        Catch ex As ScreenDataException

            ' Data-loading failures and any other exception take the same path: the abort flag is
            ' set with the exception attached.
            SetAbortAndClose(exception:=ex)

        Catch ex As Exception

            SetAbortAndClose(exception:=ex)

        Finally

            ' Runs whether or not an exception occurred; because the flag was cleared at the
            ' start, it reflects only this call.
            If IsAbortAndClose Then

                MainForm.ScreenCriticalError(Me)

            End If

        End Try

    End Sub

    ''' <summary>
    ''' Each editable control and its caption label get their permission type applied together, so a
    ''' field and its label stay in step; the save button is also covered.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

        '******************************************************************************************
        '* Override this method for all screens                                                    
        '* Take care to load remaining properties from the Screen Metadata                         
        '******************************************************************************************

        With Fields

            'Apply initial Control Permissions to Base Table Field Controls

            .ISANotesTextBox.ControlPermissions.ApplyPermissionType()
            .ISANotesTextBox_Label.ControlPermissions.ApplyPermissionType()

            .ISATypeIDComboBox.ControlPermissions.ApplyPermissionType()
            .ISATypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()

            .ISAYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            .ISAYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()

            .MainSaveButton.ControlPermissions.ApplyPermissionType()

        End With

    End Sub

    Public Overrides Sub ShowScreen()

        '*******************************************************************************
        ' Show (i.e., activate) the screen to the user
        ' Assumes that the screen has already been initialised
        ' If a screen is a ChildForm, it will be added to the MainForm
        ' Otherwise it is shown as a regular form
        '  
        ' In many (most) cases, no override is required
        '*******************************************************************************

        'Reset Screen Level Cache Items
        WFSV.IsSuppressEvents = True

        ' Cached record and lookup data from any earlier showing are dropped while events are
        ' suppressed, and suppression is lifted before Refresh so its handlers run normally.
        SCREENDATA.CacheItem = Nothing
        SCREENDATA.ISATypeIDComboBox_CACHEITEM = Nothing
        SCREENDATA.ISAYNAnswerIDComboBox_CACHEITEM = Nothing

        WFSV.IsSuppressEvents = False

        ' On first showing IsInitialised is still False, so Refresh always reloads, and
        ' RefreshControls takes its first-load branch that reads SpawnParameters.TaxReturnID.
        Refresh()

        ' Makes Enter in the dialog click the save button, whose Click the Controller routes to
        ' BusinessLogic.MainSaveButton_Click.
        CType(DialogForm, Form).AcceptButton = Fields.MainSaveButton.ButtonControl

        DataBinder.SetControlInitialValues()

        ' Set last so later Refresh calls skip the first-load reset in RefreshControls.
        IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()

        Try

            ' Controls reload on first showing, when the binder is dirty, or when screen data is
            ' not valid; a reload overwrites unsaved edits and clears IsDirty. Example: a later
            ' Refresh with IsInitialised True, IsDirty False and valid data keeps the current
            ' control values.
            If IsInitialised = False _
            OrElse _dataBinder.IsDirty = True _
            OrElse SCREENDATA.IsValid() = False Then

                _dataBinder.RefreshControls()

            End If

            IsContentShowing = True

            ' Permissions are refreshed as for a Change interaction before RefreshState, so state
            ' logic sees the current permissions.
            _businessLogic.Main_RefreshControlPermissions(userInteractionType:=UserInteractionType.Change)

            _businessLogic.RefreshState()

            SelectInitialControl()

            ' The main form's menu items are refreshed only when the shared flag requests it.
            If RENNONOR.IsRefreshMenuCount = True Then

                MainForm.RefreshMenuItems()

            End If

        Catch ex As ScreenDataException

            SetAbortAndClose(exception:=ex)

        Catch ex As Exception

            SetAbortAndClose(exception:=ex)

        Finally

            ' Unlike Initialise, the critical-error report here also requires IsNotValidation.
            If IsAbortAndClose AndAlso IsNotValidation Then

                MainForm.ScreenCriticalError(Me)

            End If

        End Try

    End Sub

    Public Overrides Function GetScreenView() As Layout.Panels.LayoutPanel
        ' Asks the View for a new layout panel on each call.
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
        ' All key handling is delegated to BusinessLogic.
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectInitialControl()

        '-------------------------------------------------------------------------------------------  
        'Select the first control on a screen                                                        
        '-------------------------------------------------------------------------------------------  

        If InitialControl IsNot Nothing Then

            ' Focus and Select are both called on the chosen control; without an InitialControl,
            ' focus falls back to the first tab stop.
            InitialControl.Focus()
            InitialControl.Select()

        Else

            SelectFirstControl()

        End If

    End Sub

    '----------------------------------------------------------------------------------------------------
    '                                      Screen Control Methods
    '----------------------------------------------------------------------------------------------------
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

        ' Counts hops so the recursion stops; with the default limit of 50, the 51st call returns
        ' Nothing.
        currentIndex += 1

        If currentIndex > limit Then

            Return Nothing

        End If

        Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

        ' Controls with TabStop False are skipped by recursing from them. Example: if the next two
        ' controls are not tab stops and the third is, the third call returns it. A Nothing from
        ' the form ends the search and is returned as is.
        If nextControl IsNot Nothing AndAlso nextControl.TabStop = False Then

            Return GetNextControl(currentControl:=nextControl, isForward:=True, currentIndex:=currentIndex, limit:=limit)

        Else

            Return nextControl

        End If

    End Function

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)

        ' Moves among tab stops only, includes controls nested in containers, and wraps from the
        ' last control back to the first.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)


    End Sub

    Friend Sub SelectFirstControl()

        ' Starting from the form itself selects its first tab-stop control, searching nested
        ' containers as well.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

        If TypeOf Screen.ActiveControl Is TextBoxes.NonMaskedTextBox Then

            ' After a NonMaskedTextBox gains focus, its text selection is reset.
            DirectCast(Screen.ActiveControl, TextBoxes.NonMaskedTextBox).ResetSelection()

        End If

    End Sub

    '----------------------------------------------------------------------------------------------------
    'Override the State Structure if you have screen specific properties that can be used by both the view and the business logic layer
    '----------------------------------------------------------------------------------------------------


End Class

''' <summary>
''' Read-only flags fixed at construction; a default State has every flag False.
''' </summary>
Public Structure State

    Public Sub New(Add As Boolean, Edit As Boolean, ISATypeID_IsCash As Boolean, ISAYNAnswerID_IsNotYes As Boolean, IsNotValidNationality As Boolean, TaxReturnStatusID_IsFinal As Boolean, VersionNo_GreaterThan1 As Boolean)

        Me.Add = Add
        Me.Edit = Edit
        Me.ISATypeID_IsCash = ISATypeID_IsCash
        Me.ISAYNAnswerID_IsNotYes = ISAYNAnswerID_IsNotYes
        Me.IsNotValidNationality = IsNotValidNationality
        Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
        Me.VersionNo_GreaterThan1 = VersionNo_GreaterThan1

    End Sub

    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property ISATypeID_IsCash As Boolean
    Public ReadOnly Property ISAYNAnswerID_IsNotYes As Boolean
    Public ReadOnly Property IsNotValidNationality As Boolean
    Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
    Public ReadOnly Property VersionNo_GreaterThan1 As Boolean

End Structure
End Namespace
