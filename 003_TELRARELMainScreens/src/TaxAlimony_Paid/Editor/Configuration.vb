' Sets up and drives the Alimony Paid editor dialog. Initialise checks the user's access to the
' TDO Submissions security group, then creates the screen's collaborators once; each receives this
' configuration and reaches the others through it. ShowScreen clears the cached screen data and
' calls Refresh while IsInitialised is still False, so the first Refresh always rebinds the
' controls and runs the post-initialise custom methods. Controller connects control events to
' BusinessLogic handlers, and State is a read-only set of six flags fixed when it is built.
Option Explicit On
Option Infer On

Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Structures
Imports RalnoRo.WinForms

Namespace TaxAlimony_Paid.Editor

'==============================================================================================================================
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    '--------------------------------------------------------------------------------------------------------------------------
    Private _view As View
    ''' <summary>
    ''' Collaborators are created only when still Nothing, so they are reused if Initialise runs
    ''' again on this instance.
    ''' </summary>
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods
    '--------------------------------------------------------------------------------------------------------------------------
    Private _SpawnParameters As SpawnParameters
    Public Property SpawnParameters() As SpawnParameters
        Get
            Return _SpawnParameters
        End Get
        Set(value As SpawnParameters)
            _SpawnParameters = value
        End Set
    End Property

    '--------------------------------------------------------------------------------------------------------------------------
    Friend Property CustomMethodResult As Common.Structures.ICustomMethodResult
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

    '--------------------------------------------------------------------------------------------------------------------------
    Friend ReadOnly Property Screen As Object
        Get
            ' DialogForm is returned as Object, so calls on Screen such as ActiveControl and
            ' GetNextControl are late-bound; Option Strict is not turned on, which lets them
            ' compile.
            Return DialogForm
        End Get
    End Property

    '--------------------------------------------------------------------------------------------------------------------------
    Friend ReadOnly Property BusinessLogic As BusinessLogic
        Get
            Return _businessLogic
        End Get
    End Property

    '--------------------------------------------------------------------------------------------------------------------------
    Friend ReadOnly Property DataBinder As DataBinder
        Get
            Return _dataBinder
        End Get
    End Property

    '--------------------------------------------------------------------------------------------------------------------------
    Friend ReadOnly Property Fields As Fields
        Get
            ' Casts the base class's _fields to this screen's Fields type; it stays Nothing until
            ' Initialise creates it.
            Return CType(_fields, Fields)
        End Get
    End Property

    '--------------------------------------------------------------------------------------------------------------------------
    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            ' True only when the focused control's Name is exactly "CancelButton", compared
            ' case-sensitively under the default binary comparison.
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    '--------------------------------------------------------------------------------------------------------------------------
    Friend ReadOnly Property CustomMethods() As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property

    '--------------------------------------------------------------------------------------------------------------------------
    Public Overrides Sub Initialise(spawnParams As Interfaces.ISpawnParameters)

        Me.SpawnParameters = CType(spawnParams, SpawnParameters)
        ' Clearing the initialised and abort flags makes a repeated Initialise start clean, and it
        ' sends the next Refresh down its first-time path.
        IsInitialised = False
        ClearAbortAndClose()
        DialogWidth = 420
        DialogHeight = 371
        ScreenName = "TaxAlimony_Paid.Editor"
        ScreenTitle = "Alimony Paid"

        ' A denied user is stopped here, before any collaborator exists, so none of the later
        ' setup runs for them.
        If Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = Security.PermissionType.AccessDenied Then
            AccessDenied($"User has Access Denied permission for TDO Submissions Security Group", "You do not have permission to access to this screen", "Initialise")
            Return
        End If

        Try
            If _fields Is Nothing Then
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

            ' The Controller constructor reads Fields and BusinessLogic to attach handlers, so it
            ' must come after both of those are created.
            If _controller Is Nothing Then
                _controller = New Controller(Me)
            End If

            If _view Is Nothing Then
                _view = New View(Me)
            End If

            ' Custom initialisation runs only once every collaborator exists, so it can use any of
            ' them through this configuration.
            _customMethods.Initialise()
        Catch ex As Common.Structures.ScreenDataException
            ' A ScreenDataException also supplies its parameter text and user message to the
            ' abort; any other exception is passed on its own.
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , , )
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            ' Either catch block sets the abort flag, and the screen is then reported as a
            ' critical error.
            If IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try

    End Sub

    '--------------------------------------------------------------------------------------------------------------------------
    Public Overrides Sub ApplyInitialPermissions()

        With Fields
            .AgreementDateDatePicker.ControlPermissions.ApplyPermissionType()
            .AgreementDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
            .AlimonyAmtTextBox.ControlPermissions.ApplyPermissionType()
            .AlimonyAmtTextBox_Label.ControlPermissions.ApplyPermissionType()
            .CurrencyIDComboBox.ControlPermissions.ApplyPermissionType()
            .CurrencyIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .PriorYearAlimonyAmtUSDTextBox.ControlPermissions.ApplyPermissionType()
            .PriorYearAlimonyAmtUSDTextBox_Label.ControlPermissions.ApplyPermissionType()
            .SocialSecurityNoTextBox.ControlPermissions.ApplyPermissionType()
            .SocialSecurityNoTextBox_Label.ControlPermissions.ApplyPermissionType()
            .TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()
            .TSJTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
            ' MainCancelButton is not in this list, so no permission type is applied to it here.
            .MainDeleteButton.ControlPermissions.ApplyPermissionType()
        End With

    End Sub

    '----------------------------------------------------------------------------------------------------------------------------------
    Public Overrides Sub ShowScreen()

        ' Event suppression covers only the clearing of the three cached SCREENDATA items. It is
        ' switched off before Refresh, so the rebinding is not suppressed.
        Settings.WFSV.IsSuppressEvents = True

        TaxAlimony_Paid.Editor.SCREENDATA.CacheItem = Nothing
        TaxAlimony_Paid.Editor.SCREENDATA.CurrencyIDComboBox_CACHEITEM = Nothing
        TaxAlimony_Paid.Editor.SCREENDATA.TSJTypeIDComboBox_CACHEITEM = Nothing

        Settings.WFSV.IsSuppressEvents = False

        ' IsInitialised is still False at this point, so this Refresh rebinds the controls and
        ' runs PostInitialise.
        Refresh()

        ' With Save as the form's AcceptButton, pressing Enter in the dialog clicks it.
        CType(DialogForm, System.Windows.Forms.Form).AcceptButton = Fields.MainSaveButton.ButtonControl
        _dataBinder.SetControlInitialValues()

        ' Set last, so that every Refresh called during ShowScreen counts as the first load.
        IsInitialised = True

    End Sub

    '--------------------------------------------------------------------------------------------------------------------------
    Public Overrides Sub Refresh()

        Try
            ' Controls are rebound on the first load, when the binder is dirty, or when the screen
            ' data is not valid. After initialisation, with a clean binder and valid data, a later
            ' Refresh skips rebinding and only refreshes permissions, state and focus.
            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not TaxAlimony_Paid.Editor.SCREENDATA.IsValid Then
                _dataBinder.RefreshControls()
            End If

            IsContentShowing = True

            If Not IsInitialised Then
                ' A validation message is shown in an OK box and the screen closes through
                ' ValidateAndClose, returning before permissions are applied. Any other message
                ' becomes a ScreenDataException, which the catch below turns into an abort.
                CustomMethodResult = _customMethods.PostInitialise()

                If CustomMethodResult.HasMessage Then
                    If CustomMethodResult.IsValidation Then
                        Helpers.MessageBoxHelper.ShowOK(CustomMethodResult.Message, False)
                        ValidateAndClose()
                        Return
                    Else
                        Throw New Common.Structures.ScreenDataException(CustomMethodResult)
                    End If
                End If
            End If

            ' Runs on every successful Refresh in this order: permissions for the Display
            ' interaction, then state, then the initial focus.
            _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Display, Nothing)
            _businessLogic.RefreshState()
            SelectInitialControl()

            If TELRAREL.Common.Helpers.RENNONOR.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If
        Catch ex As Common.Structures.ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , , )
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            ' Unlike Initialise, the critical-error report also requires IsNotValidation.
            If IsAbortAndClose AndAlso IsNotValidation Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try

    End Sub

    '----------------------------------------------------------------------------------------------------------------------------------
    Public Overrides Function GetScreenView() As LayoutPanel

        ' The View builds the layout panel that the base class displays.
        Return _view.CreateScreen

    End Function

    '----------------------------------------------------------------------------------------------------------------------------------
    Public Overloads Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)

        ' Key handling is passed to the business logic.
        _businessLogic.KeyDown(key)

    End Sub

    '----------------------------------------------------------------------------------------------------------------------------------
    Public Overrides Sub SelectInitialControl()

        ' With no InitialControl set, focus goes to the first tab-stop control on the form.
        If InitialControl Is Nothing Then
            SelectFirstControl()
        Else
            InitialControl.Focus()
            InitialControl.Select()
        End If

    End Sub

    '--------------------------------------------------------------------------------------------------------------------------
    Friend Function GetNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As System.Windows.Forms.Control

        ' Each call, recursive ones included, raises currentIndex by one. With the default limit
        ' of 50, the 51st call returns Nothing, so at most 50 lookups are made.
        currentIndex = currentIndex + 1

        If currentIndex > limit Then
            Return Nothing
        End If

        Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

        ' Controls that are not tab stops are skipped. The recursive call passes True, so skipping
        ' carries on forward even when the search began backward. Nothing is returned when no
        ' further control exists.
        If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
            Return GetNextControl(nextControl, True, currentIndex, limit)
        End If

        Return nextControl
    End Function

    '----------------------------------------------------------------------------------------------------------------------------------
    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
        ' Only tab stops are considered, nested containers are searched, and wrap makes selection
        ' go from the last control back to the first.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    '----------------------------------------------------------------------------------------------------------------------------------
    Friend Sub SelectFirstControl()
        ' Starting from the form itself selects its first tab-stop control. If that control is a
        ' NonMaskedTextBox, its selection is then reset.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

        If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
            CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
        End If
    End Sub


End Class

'---------------------------------------------------------------------------------------------------------------------------------------------
Public Structure State

    ''' <summary>
    ''' Takes the six flags in the same order as the read-only properties below, so a State value
    ''' cannot change once it is built.
    ''' </summary>
    Sub New(Add As Boolean,
            Edit As Boolean,
            HasProformaData As Boolean,
            InclSpouse_IsNo As Boolean,
            TaxReturnStatusID_IsFinal As Boolean,
            VersionNoEquals1 As Boolean)
        Me.Add = Add
        Me.Edit = Edit
        Me.HasProformaData = HasProformaData
        Me.InclSpouse_IsNo = InclSpouse_IsNo
        Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
        Me.VersionNoEquals1 = VersionNoEquals1
    End Sub

    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property HasProformaData As Boolean
    Public ReadOnly Property InclSpouse_IsNo As Boolean
    Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
    Public ReadOnly Property VersionNoEquals1 As Boolean

End Structure

'---------------------------------------------------------------------------------------------------------------------------------------------
Public Class Controller

    ''' <summary>
    ''' Handlers are attached and never removed here, so each Controller constructed adds another
    ''' subscription. Initialise builds only one because of its Nothing check. Fields and
    ''' BusinessLogic must already exist when this runs.
    ''' </summary>
    Sub New(config As Configuration)

        With config
            AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.AgreementDateDatePicker.ValueChanged, AddressOf .BusinessLogic.AgreementDateDatePicker_ValueChanged
            AddHandler .Fields.AlimonyAmtTextBox.TextChanged, AddressOf .BusinessLogic.AlimonyAmtTextBox_TextChanged
            AddHandler .Fields.CurrencyIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CurrencyIDComboBox_SelectedValueChanged
            AddHandler .Fields.SocialSecurityNoTextBox.TextChanged, AddressOf .BusinessLogic.SocialSecurityNoTextBox_TextChanged
            AddHandler .Fields.TSJTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TSJTypeIDComboBox_SelectedValueChanged

        End With

    End Sub

End Class

End Namespace
'----------------------------------------------------------------------------------------------------------------------
