' Configuration for the foreign financial account editor screen. It creates the screen's
' collaborators, applies control permissions, clears cached lookup items before display, refreshes
' the screen and handles keyboard focus. Initialise must run first: it checks the security group,
' creates Fields, CustomMethods, DataBinder, BusinessLogic, Controller and View only where each is
' missing, passing each this configuration so they share its state, then calls
' CustomMethods.Initialise. ShowScreen clears the combo box cache items with events suppressed,
' runs Refresh, and only then marks the screen initialised. Failures in Initialise and Refresh go
' to SetAbortAndClose and may be reported to the main form as a critical screen error.
Namespace TaxFBAR.Editor
Public Class Configuration
  Inherits RalnoRo.WinForms.Base.Configuration

#Region "Class Variables"

  ''' <summary>
  ''' Collaborators are created once in Initialise and reused afterwards; the read-only properties
  ''' below expose them to one another through this configuration.
  ''' </summary>
  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller
  Private _customMethods As CustomMethods
  Private _SpawnParameters As SpawnParameters
  Private _CustomMethodResult As ICustomMethodResult
  ''' <summary>
  ''' Both flags drive the save handler in BusinessLogic: after a successful save it closes the
  ''' dialog, reloads the same record, or resets the screen, depending on these two values.
  ''' </summary>
  Private _IsCloseOnSave As Boolean
  Private _IsResetOnSave As Boolean

#End Region

#Region "Initialisation"

  ''' <summary>
  ''' With these defaults, a successful save sets DialogResult to OK and closes the dialog unless a
  ''' caller changes the flags after construction.
  ''' </summary>
  Public Sub New()
    IsCloseOnSave = True
    IsResetOnSave = False
  End Sub

  ''' <summary>
  ''' Sets up the screen for the record given in spawnParameters; IsInitialised is cleared so the
  ''' next Refresh reloads controls and runs PostInitialise.
  ''' </summary>
  Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
    Me.SpawnParameters = spawnParameters
    Me.IsInitialised = False
    Me.ClearAbortAndClose()

    ' Fixed dialog size and the name and title that identify this screen.
    Me.DialogWidth = 1350
    Me.DialogHeight = 719
    Me.ScreenName = "TaxFBAR.Editor"
    Me.ScreenTitle = "Foreign Financial Account"

    ' The access check returns before the Try block, so no collaborators are created and the
    ' critical-error report in Finally is not reached for a denied user.
    If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = Security.PermissionType.AccessDenied Then
      Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen")
      Return
    End If

    Try
      'Instantiate object variables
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
      If _controller Is Nothing Then
        _controller = New Controller(Me)
      End If
      If _view Is Nothing Then
        _view = New View(Me)
      End If

      ' Runs only after every collaborator exists, so custom initialisation can reach any of them
      ' through this configuration.
      _customMethods.Initialise()

    Catch ex As ScreenDataException
      SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      SetAbortAndClose(ex)
    Finally
      ' Unlike Refresh, this reports every abort as a critical error, without checking whether it
      ' came from validation.
      If Me.IsAbortAndClose Then
        My.Forms.MainForm.ScreenCriticalError(Me)
      End If
    End Try
  End Sub


#End Region

#Region "Default Permission Priority"

  ''' <summary>
  ''' Each field's control and its label get their own permission type. MainSaveButton's permission
  ''' is what the save handler checks for FullAccess before saving, and the three buttons have no
  ''' labels.
  ''' </summary>
  Public Overrides Sub ApplyInitialPermissions()
    Dim fields = Me.Fields
    With fields

      'Settings Permissions
      .AccountCashAmtTextBox.ControlPermissions.ApplyPermissionType()
      .AccountCashAmtTextBox_Label.ControlPermissions.ApplyPermissionType()
      .AccountCurrencyIDComboBox.ControlPermissions.ApplyPermissionType()
      .AccountCurrencyIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .AccountHoldsYearEndCashYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
      .AccountHoldsYearEndCashYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .AccountIncludesSharesYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
      .AccountIncludesSharesYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .AccountOwnershipTypeIDComboBox.ControlPermissions.ApplyPermissionType()
      .AccountOwnershipTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .AccountRefTextBox.ControlPermissions.ApplyPermissionType()
      .AccountRefTextBox_Label.ControlPermissions.ApplyPermissionType()
      .BankNameTextBox.ControlPermissions.ApplyPermissionType()
      .BankNameTextBox_Label.ControlPermissions.ApplyPermissionType()
      .CanadianRESPThresholdYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
      .CanadianRESPThresholdYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .CanadianTFSATypeIDComboBox.ControlPermissions.ApplyPermissionType()
      .CanadianTFSATypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .CloseDateDatePicker.ControlPermissions.ApplyPermissionType()
      .CloseDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
      .ClosedThisYearYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
      .ClosedThisYearYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .CountryIDComboBox.ControlPermissions.ApplyPermissionType()
      .CountryIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .EarntInterestIncomeYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
      .EarntInterestIncomeYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .HighestPeakBalanceTextBox.ControlPermissions.ApplyPermissionType()
      .HighestPeakBalanceTextBox_Label.ControlPermissions.ApplyPermissionType()
      .JointAccountHolderRelationshipTextTextBox.ControlPermissions.ApplyPermissionType()
      .JointAccountHolderRelationshipTextTextBox_Label.ControlPermissions.ApplyPermissionType()
      .JointAccountHolderTextTextBox.ControlPermissions.ApplyPermissionType()
      .JointAccountHolderTextTextBox_Label.ControlPermissions.ApplyPermissionType()
      .LifeInsuranceTypeIDComboBox.ControlPermissions.ApplyPermissionType()
      .LifeInsuranceTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .OpenDateDatePicker.ControlPermissions.ApplyPermissionType()
      .OpenDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
      .OpenedThisYearYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
      .OpenedThisYearYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .OtherAccountCriteriaYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
      .OtherAccountCriteriaYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .OtherAccountMedicalYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
      .OtherAccountMedicalYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .OtherFBARAccountTypeNameTextBox.ControlPermissions.ApplyPermissionType()
      .OtherFBARAccountTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
      .PensionContributionTypeIDComboBox.ControlPermissions.ApplyPermissionType()
      .PensionContributionTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .PensionTypeIDComboBox.ControlPermissions.ApplyPermissionType()
      .PensionTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .SignatureAuthorityFirstNameTextBox.ControlPermissions.ApplyPermissionType()
      .SignatureAuthorityFirstNameTextBox_Label.ControlPermissions.ApplyPermissionType()
      .SignatureAuthorityNameTextBox.ControlPermissions.ApplyPermissionType()
      .SignatureAuthorityNameTextBox_Label.ControlPermissions.ApplyPermissionType()
      .SignatureAuthorityRefTextBox.ControlPermissions.ApplyPermissionType()
      .SignatureAuthorityRefTextBox_Label.ControlPermissions.ApplyPermissionType()
      .SignatureAuthorityRefTypeIDComboBox.ControlPermissions.ApplyPermissionType()
      .SignatureAuthorityRefTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .SignatureAuthorityRelationshipTextTextBox.ControlPermissions.ApplyPermissionType()
      .SignatureAuthorityRelationshipTextTextBox_Label.ControlPermissions.ApplyPermissionType()
      .SIPCriteriaYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
      .SIPCriteriaYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .SIPTypeIDComboBox.ControlPermissions.ApplyPermissionType()
      .SIPTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()
      .TSJTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .UKCashISAYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
      .UKCashISAYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .UKContractBasedGroupPensionYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
      .UKContractBasedGroupPensionYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .USDHighestPeakBalanceTextBox.ControlPermissions.ApplyPermissionType()
      .USDHighestPeakBalanceTextBox_Label.ControlPermissions.ApplyPermissionType()
      .USDYearEndBalanceTextBox.ControlPermissions.ApplyPermissionType()
      .USDYearEndBalanceTextBox_Label.ControlPermissions.ApplyPermissionType()
      .YearEndBalanceTextBox.ControlPermissions.ApplyPermissionType()
      .YearEndBalanceTextBox_Label.ControlPermissions.ApplyPermissionType()
      .BranchFullAddressTextBox.ControlPermissions.ApplyPermissionType()
      .BranchFullAddressTextBox_Label.ControlPermissions.ApplyPermissionType()
      .FBARAccountTypeIDComboBox.ControlPermissions.ApplyPermissionType()
      .FBARAccountTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .TaxPreferredSavingsAccountTypeIDComboBox.ControlPermissions.ApplyPermissionType()
      .TaxPreferredSavingsAccountTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .Main_EditAddressButton.ControlPermissions.ApplyPermissionType()
      .MainSaveButton.ControlPermissions.ApplyPermissionType()
      .MainDeleteButton.ControlPermissions.ApplyPermissionType()
    End With
  End Sub
#End Region

#Region "Display and Refresh"

  Public Overrides Sub ShowScreen()
    'Must Default any Global Cache Items that are to be displayed in Read mode 
    WFSV.IsSuppressEvents = True
    SCREENDATA.CacheItem = Nothing
    SCREENDATA.AccountCurrencyIDComboBox_CACHEITEM = Nothing
    SCREENDATA.AccountHoldsYearEndCashYNAnswerIDComboBox_CACHEITEM = Nothing
    SCREENDATA.AccountIncludesSharesYNAnswerIDComboBox_CACHEITEM = Nothing
    SCREENDATA.AccountOwnershipTypeIDComboBox_CACHEITEM = Nothing
    SCREENDATA.CanadianRESPThresholdYNAnswerIDComboBox_CACHEITEM = Nothing
    SCREENDATA.CanadianTFSATypeIDComboBox_CACHEITEM = Nothing
    SCREENDATA.ClosedThisYearYNAnswerIDComboBox_CACHEITEM = Nothing
    SCREENDATA.CountryIDComboBox_CACHEITEM = Nothing
    SCREENDATA.EarntInterestIncomeYNAnswerIDComboBox_CACHEITEM = Nothing
    SCREENDATA.LifeInsuranceTypeIDComboBox_CACHEITEM = Nothing
    SCREENDATA.OpenedThisYearYNAnswerIDComboBox_CACHEITEM = Nothing
    SCREENDATA.OtherAccountCriteriaYNAnswerIDComboBox_CACHEITEM = Nothing
    SCREENDATA.OtherAccountMedicalYNAnswerIDComboBox_CACHEITEM = Nothing
    SCREENDATA.PensionContributionTypeIDComboBox_CACHEITEM = Nothing
    SCREENDATA.PensionTypeIDComboBox_CACHEITEM = Nothing
    SCREENDATA.SignatureAuthorityRefTypeIDComboBox_CACHEITEM = Nothing
    SCREENDATA.SIPCriteriaYNAnswerIDComboBox_CACHEITEM = Nothing
    SCREENDATA.SIPTypeIDComboBox_CACHEITEM = Nothing
    SCREENDATA.TSJTypeIDComboBox_CACHEITEM = Nothing
    SCREENDATA.UKCashISAYNAnswerIDComboBox_CACHEITEM = Nothing
    SCREENDATA.UKContractBasedGroupPensionYNAnswerIDComboBox_CACHEITEM = Nothing
    SCREENDATA.FBARAccountTypeIDComboBox_CACHEITEM = Nothing
    SCREENDATA.TaxPreferredSavingsAccountTypeIDComboBox_CACHEITEM = Nothing
    WFSV.IsSuppressEvents = False

    'Base Screen Levels
    Me.Refresh()
    ' Pressing Enter in the dialog triggers the save button.
    DialogForm.AcceptButton = Me.Fields.MainSaveButton.ButtonControl
    'After refresh to ensure defaults set
    Me.DataBinder.SetControlInitialValues()
    ' Set last, so later Refresh calls skip PostInitialise and reload controls only when the data
    ' is dirty or invalid.
    Me.IsInitialised = True


  End Sub

  Public Overrides Sub Refresh()
    Try

      ' Controls reload when any one of three conditions holds. For example, on an initialised
      ' screen with no pending edits and valid screen data, the reload is skipped and only
      ' permissions, state and focus are refreshed.
      If Not Me.IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
        _dataBinder.RefreshControls()
      End If

      Me.IsContentShowing = True

      If Not Me.IsInitialised Then
        ' PostInitialise runs only on the first refresh after initialisation. A validation message
        ' is shown and the screen closes through ValidateAndClose, and the Return skips the rest.
        ' Any other message is thrown as a ScreenDataException and handled by the Catch below.
        CustomMethodResult = _customMethods.PostInitialise()
        If CustomMethodResult.HasMessage Then
          If CustomMethodResult.IsValidation Then
            MessageBoxHelper.ShowOK(CustomMethodResult.Message, False)
            ValidateAndClose()
            Return
          Else
            Throw New TELRAREL.Common.Structures.ScreenDataException(CustomMethodResult)
          End If
        End If
      End If

      ' Permissions are refreshed before the control state and before focus is set, so focus lands
      ' on a control in its updated state.
      _businessLogic.Main_RefreshControlPermissions()

      _businessLogic.RefreshState()

      Me.SelectInitialControl()

      ' The main form menu items are refreshed only when RENNONOR.IsRefreshMenuCount is set.
      If RENNONOR.IsRefreshMenuCount Then
        My.Forms.MainForm.RefreshMenuItems()
      End If

    Catch ex As ScreenDataException
      Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      Me.SetAbortAndClose(ex)
    Finally
      ' Aborts that came from validation have already shown their message, so only other aborts
      ' are reported as critical errors.
      If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then
        My.Forms.MainForm.ScreenCriticalError(Me)
      End If
    End Try

  End Sub

  ''' <summary>
  ''' Builds the layout panel through View, which is created in Initialise; this needs Initialise to
  ''' have run first.
  ''' </summary>
  Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
    Return _view.CreateScreen()
  End Function
#End Region

#Region "Key Processing"

  ''' <summary>
  ''' Key handling is passed entirely to BusinessLogic.
  ''' </summary>
  Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
    _businessLogic.KeyDown(key)
  End Sub

#End Region

#Region "Properties"
  ''' <summary>
  ''' Returns the dialog form that hosts this screen; the navigation helpers below use it to move
  ''' focus.
  ''' </summary>
  Friend ReadOnly Property Screen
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
      ' The cast to this screen's Fields type gives callers typed access to the controls created
      ' in Initialise.
      Return DirectCast(_fields, Fields)
    End Get
  End Property

  ''' <summary>
  ''' True only when the focused control's name is exactly "CancelButton".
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

#Region "User Variables"
  ''' <summary>
  ''' Holds the parameters the screen was opened with. The save handler writes the saved TaxFBARID
  ''' back here before reloading the record.
  ''' </summary>
  Public Property SpawnParameters() As SpawnParameters
    Get
      Return _SpawnParameters
    End Get
    Set(ByVal value As SpawnParameters)
      _SpawnParameters = value
    End Set
  End Property

  ''' <summary>
  ''' Holds the most recent PostInitialise result, which Refresh checks for a message.
  ''' </summary>
  Friend Property CustomMethodResult As TELRAREL.Common.Structures.ICustomMethodResult
    Get
      Return _CustomMethodResult
    End Get
    Set(value As TELRAREL.Common.Structures.ICustomMethodResult)
      _CustomMethodResult = value
    End Set
  End Property


  ''' <summary>
  ''' If True, a successful save sets DialogResult to OK. If False and IsResetOnSave is also False,
  ''' the screen is marked uninitialised, the saved TaxFBARID is copied into SpawnParameters, and
  ''' Refresh reloads the record.
  ''' </summary>
  Friend Property IsCloseOnSave As Boolean
    Get
      Return Me._IsCloseOnSave
    End Get
    Set(value As Boolean)
      Me._IsCloseOnSave = value
    End Set
  End Property

  ''' <summary>
  ''' If True, after totals are recalculated a successful save marks the screen uninitialised and
  ''' refreshes it. While IsCloseOnSave is True, this happens after DialogResult has already been
  ''' set to OK.
  ''' </summary>
  Friend Property IsResetOnSave As Boolean
    Get
      Return Me._IsResetOnSave
    End Get
    Set(value As Boolean)
      Me._IsResetOnSave = value
    End Set
  End Property

#End Region
#End Region

#Region "Navigation Functions"

  ''' <summary>
  ''' A preset initial control gets both Focus and Select; without one, focus falls back to the
  ''' first tab stop on the form.
  ''' </summary>
  Public Overrides Sub SelectInitialControl()
    If Me.InitialControl IsNot Nothing Then
      Me.InitialControl.Focus()
      Me.InitialControl.Select()
    Else
      SelectFirstControl()
    End If
  End Sub

  ''' <summary>
  ''' Finds the next control from the form's tab order and steps past any with TabStop False by
  ''' calling itself. currentIndex counts the calls: the first call raises 0 to 1, and with the
  ''' default limit of 50 the call that would raise the count to 51 returns Nothing, so a long run
  ''' of hidden controls cannot recurse without end.
  ''' </summary>
  Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
    currentIndex += 1
    If currentIndex > limit Then Return Nothing

    Dim ctl As Control = Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
    'Make sure the control is TabStop = True as call can return hidden controls
    If ctl IsNot Nothing AndAlso ctl.TabStop = False Then
      Return Me.GetNextControl(currentControl:=ctl, isForward:=True, currentIndex:=currentIndex, limit:=limit)
    Else
      Return ctl
    End If
  End Function

  Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
    ' Moves focus among tab stops only, including controls nested in containers, and wraps from
    ' the last control back to the first.
    Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub

  Friend Sub SelectFirstControl()
    ' Starting from the form itself selects the first tab stop in tab order. If that is a
    ' NonMaskedTextBox, its text selection is then reset through ResetSelection.
    Me.Screen.SelectNextControl(ctl:=Me.Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
    If TypeOf Me.Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
      DirectCast(Me.Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
    End If
  End Sub
#End Region

End Class
End Namespace
