' Builds and runs an editor dialog for one gift or inheritance record. Initialise checks the
' user's permission, then creates the field set, custom methods, data binder, business logic,
' controller and view. Each of these is passed this object, so they share its state through its
' properties. ShowScreen clears cached combo items, then calls Refresh while IsInitialised is
' still False, so that first pass reloads the controls and runs the post-initialise hook. Failures
' in either stage are recorded with SetAbortAndClose and reported to the main form as a critical
' error. State carries read-only condition flags.
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers

Namespace TaxGift_FromPerson.Editor
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    Private _view As View

    Private _dataBinder As DataBinder

    Private _businessLogic As BusinessLogic

    Private _controller As Controller

    Private _customMethods As CustomMethods

    Private _SpawnParameters As SpawnParameters
    Public Property SpawnParameters() As SpawnParameters
        Get
            Return _SpawnParameters
        End Get
        Set(ByVal Value As SpawnParameters)
            _SpawnParameters = Value
        End Set
    End Property

    Friend Property CustomMethodResult() As TELRAREL.Common.Structures.ICustomMethodResult
        Get
            Return _CustomMethodResult
        End Get
        Set(ByVal Value As TELRAREL.Common.Structures.ICustomMethodResult)
            _CustomMethodResult = Value
        End Set
    End Property
    Private _CustomMethodResult As TELRAREL.Common.Structures.ICustomMethodResult

    Friend Property IsCloseOnSave() As Boolean = True
    Friend Property IsResetOnSave() As Boolean = False

    ''' <summary>
    ''' No As clause is given, so this returns Object and calls such as Screen.ActiveControl or
    ''' Screen.SelectNextControl are resolved at run time against DialogForm.
    ''' </summary>
    Friend Shadows ReadOnly Property Screen()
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

    Friend Shadows ReadOnly Property Fields() As Fields
        Get
            Return _fields ' Note: Use the ctype routine to return the screen if the Field Names Need Intellisence.
        End Get
    End Property

    ''' <summary>
    ''' Indicates that the Cancel Button has the focus.
    ''' </summary>
    ''' <remarks>
    ''' This property is only applicable to screens with dialog controls.
    ''' </remarks>
    Friend ReadOnly Property IsCancelButtonActive() As Boolean
        Get
            ' Matches by control name only, so any control named "CancelButton" counts as the
            ' cancel button.
            Return (Screen.ActiveControl.Name = "CancelButton")
        End Get
    End Property

    Friend ReadOnly Property CustomMethods() As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property

    ''' <summary>
    ''' Initialise Screen
    ''' </summary> 
    Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
        Me.SpawnParameters = spawnParameters
        ' Reset so that the next Refresh takes the first-pass path: it reloads the controls and
        ' calls PostInitialise.
        IsInitialised = False

        ' Clears any abort flag from an earlier run, so the check in Finally reflects only this
        ' call.
        ClearAbortAndClose()

        Const DEFAULT_WIDTH As Integer = 620
        Const DEFAULT_HEIGHT As Integer = 516
        Const SCREEN_NAME As String = "TaxGift_FromPerson.Editor"
        Const SCREEN_TITLE As String = "Gift or Inheritance From Person"
        DialogWidth = DEFAULT_WIDTH
        DialogHeight = DEFAULT_HEIGHT
        ScreenName = SCREEN_NAME
        ScreenTitle = SCREEN_TITLE

        ' This check sits before the Try, so on denial the Return skips the Finally block and none
        ' of the editor parts are created.
        If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
            AccessDenied($"User has Access Denied permission for TDO Submissions Security Group", $"You do not have permission to access to this screen", "Initialise")
            Return
        End If

        Try

            ' Initialise Form
            If IsNothing(_fields) = True Then _fields = New Fields(Me)
            If IsNothing(_customMethods) = True Then _customMethods = New CustomMethods(Me)
            If IsNothing(_dataBinder) = True Then _dataBinder = New DataBinder(Me)
            If IsNothing(_businessLogic) = True Then _businessLogic = New BusinessLogic(Me)
            ' Controller's constructor reads Fields and BusinessLogic to attach handlers, so it
            ' must come after both of them are created.
            If IsNothing(_controller) = True Then _controller = New Controller(Me)
            If IsNothing(_view) = True Then _view = New View(Me)
            ' Runs only after every part exists, so the custom methods can reach any of them
            ' through this object.
            _customMethods.Initialise()

        Catch ex As TELRAREL.Common.Structures.ScreenDataException
            ' A ScreenDataException also carries parameter text and a user-facing message, and
            ' both are passed on to the abort.
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            SetAbortAndClose(ex)

        Finally
            If IsAbortAndClose = True Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

    Public Overrides Sub ApplyInitialPermissions()
        With Me.Fields
            .CurrencyIDComboBox.ControlPermissions.ApplyPermissionType()
            .CurrencyIDComboBox_Label.ControlPermissions.ApplyPermissionType()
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
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
            .MainDeleteButton.ControlPermissions.ApplyPermissionType()

        End With
    End Sub

    Public Overrides Sub ShowScreen()
        ' Event suppression is switched on only while the four cached items are cleared, and
        ' switched off again before Refresh runs.
        WFSV.IsSuppressEvents = True
        SCREENDATA.CacheItem = Nothing
        SCREENDATA.CurrencyIDComboBox_CACHEITEM = Nothing
        SCREENDATA.TaxRelationshipIDComboBox_CACHEITEM = Nothing
        SCREENDATA.TSJTypeIDComboBox_CACHEITEM = Nothing
        WFSV.IsSuppressEvents = False
        ' IsInitialised is still False here, so this Refresh reloads the controls and runs
        ' PostInitialise. It becomes True only after initial values are set, so later Refresh
        ' calls skip that first-pass work.
        Me.Refresh()
        ' Makes Enter trigger the main Save button.
        Me.DialogForm.AcceptButton = Me.Fields.MainSaveButton.ButtonControl
        Me.DataBinder.SetControlInitialValues()
        IsInitialised = True
    End Sub

    ' Refresh
    Public Overrides Sub Refresh()
        '---------------------------------------------------------------------------------------------------------------------
        ' Controls And DataBinding
        '---------------------------------------------------------------------------------------------------------------------
        Try
            ' Controls are reloaded on the first pass, when the binder is dirty, or when the
            ' screen data is not valid; otherwise the current control contents are kept.
            If IsInitialised = False OrElse _dataBinder.IsDirty = True OrElse SCREENDATA.IsValid = False Then
                _dataBinder.RefreshControls()
            End If

            IsContentShowing = True

            If IsInitialised = False Then
                ' The PostInitialise result has three outcomes: no message continues the refresh;
                ' a validation message is shown, the screen is validated and closed, and the
                ' method exits; any other message is thrown and caught below as a
                ' ScreenDataException.
                CustomMethodResult = _customMethods.PostInitialise()
                If _CustomMethodResult.HasMessage = True Then
                    If _CustomMethodResult.IsValidation = True Then
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_CustomMethodResult.Message, False)
                        ValidateAndClose()
                        Exit Sub
                    Else
                        Throw New TELRAREL.Common.Structures.ScreenDataException(_CustomMethodResult)
                    End If
                End If
            End If

            ' Business Logic
            _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Normal)

            ' Refresh Control Header Fields
            Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle

            ' Runs after permissions and the subtitle have been refreshed, and before the initial
            ' control is selected.
            _businessLogic.RefreshState()

            ' Ensure Editing Control Is Selected
            SelectInitialControl()

            ' Mainform Menu Link - Refresh Menu Items
            If RENNONOR.IsRefreshMenuCount = True Then MainForm.RefreshMenuItems()

        Catch ex As TELRAREL.Common.Structures.ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            SetAbortAndClose(ex)

        Finally
            ' Unlike Initialise, this also requires IsNotValidation, so an abort flagged during
            ' the validation close path is not necessarily reported as critical.
            If IsAbortAndClose = True AndAlso IsNotValidation = True Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try

    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectInitialControl()

        ' A set InitialControl takes priority and gets both focus and selection; only when it is
        ' Nothing does selection fall back to the first tab-stop control.
        If Not (InitialControl Is Nothing) Then
            InitialControl.Focus()
            InitialControl.Select()
            Exit Sub
        End If

        SelectFirstControl()
    End Sub

    ''' <summary>
    ''' Recurses past controls whose TabStop is False. currentIndex counts the calls: with the
    ''' defaults the first call makes it 1, and the 51st call exceeds the limit of 50 and returns
    ''' Nothing, which ends the search.
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As System.Windows.Forms.Control
        currentIndex += 1
        If currentIndex > limit Then
            Return Nothing
        End If
        Dim ctlNext As System.Windows.Forms.Control = Screen.GetNextControl(currentControl, isForward)
        If Not (ctlNext Is Nothing) AndAlso ctlNext.TabStop = False Then
            ctlNext = GetNextControl(ctlNext, True, currentIndex, limit)
        End If
        Return ctlNext
    End Function

    Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)
        ' The three True arguments restrict selection to tab-stop controls, include nested
        ' children, and wrap from the last control back to the first.
        Screen.SelectNextControl(currentControl, isForward, True, True, True)
    End Sub

    Friend Sub SelectFirstControl()
        ' Starting from the form itself selects its first tab-stop control. A NonMaskedTextBox
        ' that receives focus then has its selection reset.
        Screen.SelectNextControl(Screen, True, True, True, True)
        If (TypeOf (Screen.ActiveControl) Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox) Then
            CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
        End If
    End Sub

End Class

''' <summary>
''' The flags are set only through the constructor and have no setters, so each State value stays
''' fixed after it is built.
''' </summary>
Public Structure State

    Public ReadOnly Property Add() As Boolean
    Public ReadOnly Property Edit() As Boolean
    Public ReadOnly Property InclSpouse_IsNo() As Boolean
    Public ReadOnly Property TaxRelationshipID_IsNotOther() As Boolean
    Public ReadOnly Property TaxReturnStatusID_IsFinal() As Boolean
    Public ReadOnly Property VersionNoEquals1() As Boolean

    Public Sub New(
     Add As Boolean,
     Edit As Boolean,
     InclSpouse_IsNo As Boolean,
     TaxRelationshipID_IsNotOther As Boolean,
     TaxReturnStatusID_IsFinal As Boolean,
     VersionNoEquals1 As Boolean)
        Me.Add = Add
        Me.Edit = Edit
        Me.InclSpouse_IsNo = InclSpouse_IsNo
        Me.TaxRelationshipID_IsNotOther = TaxRelationshipID_IsNotOther
        Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
        Me.VersionNoEquals1 = VersionNoEquals1
    End Sub

End Structure
End Namespace
