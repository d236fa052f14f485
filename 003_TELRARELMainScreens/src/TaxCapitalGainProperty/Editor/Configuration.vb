' Sets up and drives a dialog-based editor screen. Initialise first checks the "TDO Submissions"
' security group. It then creates the collaborators (Fields, CustomMethods, DataBinder,
' BusinessLogic, Controller, View), passing each this instance, and runs the custom
' initialisation. ShowScreen clears cached combo-box items in the screen data, calls Refresh,
' makes the save button the dialog's accept button, records the controls' initial values and only
' then marks the screen initialised. Refresh rebinds controls when needed, runs
' post-initialisation on the first pass only, then refreshes permissions and state and focuses a
' starting control; its failures, like those of Initialise, go through SetAbortAndClose and
' MainForm.ScreenCriticalError.
Option Explicit On
Option Infer Off

Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers

Imports TELRAREL.Common.Constants
Imports TELRAREL.Common.Enums
Imports TELRAREL.Common.Structures

Imports TELRAREL.Common.Helpers

Namespace TaxCapitalGainProperty.Editor

  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    ''' <summary>
    ''' Collaborators are created once in Initialise and each receives this configuration, so they
    ''' reach one another through its properties.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder

    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods
    Private _SpawnParameters As SpawnParameters
    ''' <summary>
    ''' Set by Refresh from PostInitialise; its HasMessage and IsValidation flags decide whether the
    ''' screen closes quietly or aborts.
    ''' </summary>
    Friend Property CustomMethodResult As ICustomMethodResult

#Region " Properties"

    Public Property SpawnParameters() As SpawnParameters
      Get
        Return _SpawnParameters
      End Get
      Set(ByVal value As SpawnParameters)
        _SpawnParameters = value
      End Set
    End Property

#Region " Behaviour Properties "
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False 
#End Region

    ''' <summary>
    ''' Declared without a type, so it returns Object, and members used on it, such as
    ''' ActiveControl, GetNextControl and SelectNextControl, are resolved at run time.
    ''' </summary>
    Friend ReadOnly Property Screen() 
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

    ''' <summary>
    ''' Casts the base class's _fields to this screen's Fields type; it is Nothing until Initialise
    ''' has run past the permission check.
    ''' </summary>
    Friend ReadOnly Property Fields() As Fields
      Get
        Return CType(_fields, Fields)
      End Get
    End Property


    ''' <summary>
    ''' Needs a focused control on the form: with no active control, ActiveControl is Nothing and
    ''' reading Name throws.
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive() As Boolean
      Get
        Return (Screen.ActiveControl.Name = "CancelButton") 
      End Get
    End Property

    Friend ReadOnly Property CustomMethods() As CustomMethods
      Get
        Return _customMethods
      End Get
    End Property

#End Region

    ''' <summary>
    ''' The cast at the top sits outside the Try, so a spawn-parameter object of another type
    ''' propagates to the caller instead of reaching SetAbortAndClose.
    ''' </summary>
    Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters) 
      Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

      ' Resetting the flag makes the next Refresh act as a first pass, so it rebinds controls and
      ' runs PostInitialise.
      Me.IsInitialised = False

      ' Clears any earlier abort so the Finally block below reports only failures from this call.
      ClearAbortAndClose()

      DialogWidth = 1220
      DialogHeight = 632
      ScreenName = "TaxCapitalGainProperty.Editor"
      ScreenTitle = "Real Property Capital Gain"

      ' On AccessDenied the method returns before any collaborator is built, leaving Fields,
      ' DataBinder and the rest as Nothing.
      If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
        AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen", "Initialise")
        Return
      End If

      Try

        ' The Is Nothing guards let Initialise run again on the same instance without replacing
        ' existing collaborators; they are created in this order.
        If _fields Is Nothing Then _fields = New Fields(Me)

        If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)

        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)

        ' Custom initialisation runs only after every collaborator exists.
        _customMethods.Initialise()

      Catch ex As ScreenDataException
        ' ScreenDataException supplies its parameter text and user-facing message; any other
        ' exception is passed on its own.
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        If IsAbortAndClose Then
          MainForm.ScreenCriticalError(Me)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Applies the permission type of each field control, mostly paired with its label;
    ''' SettlementCurrencyIDComboBox, the edit-address button and the save and delete buttons have
    ''' no label call.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
      With Fields

        .CurrencyIDComboBox.ControlPermissions.ApplyPermissionType()
        .CurrencyIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        
        .EverRentedYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
        .EverRentedYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        
        .HomeExclusionYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
        .HomeExclusionYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        
        .IsOwned2YearsCheckBox.ControlPermissions.ApplyPermissionType()
        .IsOwned2YearsCheckBox_Label.ControlPermissions.ApplyPermissionType()
        
        .MortgageLastNegotiatedDateDatePicker.ControlPermissions.ApplyPermissionType()
        .MortgageLastNegotiatedDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
        
        .MortgageOriginationDateDatePicker.ControlPermissions.ApplyPermissionType()
        .MortgageOriginationDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
        
        .NoOfRentalDaysTextBox.ControlPermissions.ApplyPermissionType()
        .NoOfRentalDaysTextBox_Label.ControlPermissions.ApplyPermissionType()
        
        .OtherSaleYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
        .OtherSaleYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        
        .PrimaryResidenceYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
        .PrimaryResidenceYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        
        .PropertyImprovementYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
        .PropertyImprovementYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        
        .PurchaseDateDatePicker.ControlPermissions.ApplyPermissionType()
        .PurchaseDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
        
        .PurchasePriceTextBox.ControlPermissions.ApplyPermissionType()
        .PurchasePriceTextBox_Label.ControlPermissions.ApplyPermissionType()
        
        .SaleDateDatePicker.ControlPermissions.ApplyPermissionType()
        .SaleDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
        
        .SaleExpenseAmtTextBox.ControlPermissions.ApplyPermissionType()
        .SaleExpenseAmtTextBox_Label.ControlPermissions.ApplyPermissionType()
        
        .SaleExpenseTextTextBox.ControlPermissions.ApplyPermissionType()
        .SaleExpenseTextTextBox_Label.ControlPermissions.ApplyPermissionType()
        
        .SalePriceTextBox.ControlPermissions.ApplyPermissionType()
        .SalePriceTextBox_Label.ControlPermissions.ApplyPermissionType()
        
        .SettlementAmtTextBox.ControlPermissions.ApplyPermissionType()
        .SettlementAmtTextBox_Label.ControlPermissions.ApplyPermissionType()
        
        .SettlementCurrencyIDComboBox.ControlPermissions.ApplyPermissionType()
        
        .SettlementDateDatePicker.ControlPermissions.ApplyPermissionType()
        .SettlementDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
        
        .SettlementYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
        .SettlementYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        
        .TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()
        .TSJTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        
        .PropertyFullAddressTextBox.ControlPermissions.ApplyPermissionType()
        .PropertyFullAddressTextBox_Label.ControlPermissions.ApplyPermissionType()
        
        .Main_EditPropertyAddressButton.ControlPermissions.ApplyPermissionType()


        .MainSaveButton.ControlPermissions.ApplyPermissionType()
        .MainDeleteButton.ControlPermissions.ApplyPermissionType()

      End With

    End Sub

    Public Overrides Sub ShowScreen()
      ' The cached items are cleared between IsSuppressEvents True and False; Refresh afterwards
      ' runs with the flag back to False.
      WFSV.IsSuppressEvents = True
      ' Drops the cached record and the cached item of each of the nine combo boxes before
      ' refreshing.
      SCREENDATA.CacheItem = Nothing

      SCREENDATA.CurrencyIDComboBox_CACHEITEM = Nothing

      SCREENDATA.EverRentedYNAnswerIDComboBox_CACHEITEM = Nothing

      SCREENDATA.HomeExclusionYNAnswerIDComboBox_CACHEITEM = Nothing

      SCREENDATA.OtherSaleYNAnswerIDComboBox_CACHEITEM = Nothing

      SCREENDATA.PrimaryResidenceYNAnswerIDComboBox_CACHEITEM = Nothing

      SCREENDATA.PropertyImprovementYNAnswerIDComboBox_CACHEITEM = Nothing

      SCREENDATA.SettlementCurrencyIDComboBox_CACHEITEM = Nothing

      SCREENDATA.SettlementYNAnswerIDComboBox_CACHEITEM = Nothing

      SCREENDATA.TSJTypeIDComboBox_CACHEITEM = Nothing

      WFSV.IsSuppressEvents = False

      Refresh()
      DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
      ' Initial values are recorded after Refresh, so they reflect the freshly bound data.
      ' IsInitialised is set last so that this Refresh still runs as the first pass.
      DataBinder.SetControlInitialValues()
      Me.IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
      Try

        ' Controls are rebound on the first pass, when the binder is dirty or when the screen data
        ' is invalid; otherwise the current bindings are kept.
        If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
          _dataBinder.RefreshControls()
        End If

        IsContentShowing = True

        If Not IsInitialised Then
          ' Runs only on the first pass after Initialise or ShowScreen.
          CustomMethodResult = _customMethods.PostInitialise()

          If CustomMethodResult.HasMessage Then
            ' A validation message is shown and the screen closes, returning before permissions
            ' and state are refreshed. Any other message becomes a ScreenDataException, which the
            ' Catch below turns into an abort.
            If CustomMethodResult.IsValidation Then
              MessageBoxHelper.ShowOK(CustomMethodResult.Message, False)
              ValidateAndClose()
              Return
            Else
              Throw New ScreenDataException(CustomMethodResult)
            End If
          End If
        End If

        ' Permissions are refreshed with no particular interaction, then the state.
        _businessLogic.Main_RefreshControlPermissions(UserInteractionType.NotSet, Nothing)
        _businessLogic.RefreshState()

        SelectInitialControl()

        If RENNONOR.IsRefreshMenuCount Then
          MainForm.RefreshMenuItems()
        End If

      Catch ex As ScreenDataException
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        ' The critical error is reported only when aborting for a reason other than validation.
        If IsAbortAndClose AndAlso IsNotValidation Then
          MainForm.ScreenCriticalError(Me)
        End If
      End Try
    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
      Return _view.CreateScreen()
    End Function


    Public Overrides Sub KeyDown(key As KeyEventArgs)
      Me._businessLogic.KeyDown(key)
    End Sub

    ''' <summary>
    ''' Gives the configured InitialControl focus and selection; without one, focuses the first tab
    ''' stop.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
      If Not Me.InitialControl Is Nothing Then

        Me.InitialControl.Focus()
        Me.InitialControl.Select()
      Else
        SelectFirstControl()
      End If
    End Sub


    ''' <summary>
    ''' Walks the form's tab order and skips controls whose TabStop is False by recursing. Each call
    ''' adds one to currentIndex, so with the defaults the first call has index 1 and the 51st call
    ''' returns Nothing. A run of 50 non-tab-stop controls therefore ends the search with Nothing.
    ''' Recursive steps search forward whatever isForward was.
    ''' </summary>
    Friend Function GetNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As System.Windows.Forms.Control

      currentIndex += 1

      If currentIndex > limit Then
        Return Nothing
      End If

      Dim nextCTL As Control = Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

      If Not nextCTL Is Nothing AndAlso nextCTL.TabStop = False Then
        Return GetNextControl(nextCTL, True, currentIndex, limit)
      Else
        Return nextCTL
      End If

    End Function

    ''' <summary>
    ''' Moves focus to the next tab-stop control, looking inside containers and wrapping at the end
    ''' of the tab order.
    ''' </summary>
    Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean)

      Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

    End Sub

    Friend Sub SelectFirstControl()

      ' Starting from the form itself selects its first tab-stop control.
      Me.Screen.SelectNextControl(ctl:=Me.Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

      ' A NonMaskedTextBox that receives focus here has its selection reset.
      If (TypeOf (Me.Screen.ActiveControl) Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox) Then
        CType(Me.Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()

      End If

    End Sub

  End Class

End Namespace
