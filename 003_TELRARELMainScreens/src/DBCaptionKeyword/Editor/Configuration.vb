' Configuration builds and holds the keyword editor screen's helpers: Fields, CustomMethods,
' DataBinder, BusinessLogic, Controller and View. Each receives this object, so they share its
' state and reach one another through its properties. The base screen lifecycle runs Initialise
' first, which checks permission, creates the helpers and runs CustomMethods.Initialise.
' ShowScreen then calls Refresh, which clears the controls and runs PostInitialise on the first
' pass, and afterwards sets IsInitialised. Failures in either step are routed to SetAbortAndClose
' and the main form's critical error handler. The class also gives tab-order navigation over the
' dialog form.
Imports RalnoRo

Namespace DBCaptionKeyword.Editor

  Public Class Configuration
    Inherits WinForms.Base.Configuration

    ''' <summary>
    ''' The helpers are created once in Initialise. Each one receives this Configuration and reaches
    ''' the others through the Friend properties below.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods
    ''' <summary>
    ''' Holds the spawn parameters passed to Initialise.
    ''' </summary>
    Dim _SpawnParameters As SpawnParameters
    Dim _CustomMethodResult As Common.Structures.ICustomMethodResult
    ''' <summary>
    ''' Close-on-save starts enabled and reset-on-save starts disabled until a caller changes them.
    ''' </summary>
    Dim _IsCloseOnSave As Boolean = True
    Dim _IsResetOnSave As Boolean = False

    Public Property SpawnParameters() As SpawnParameters
      Get
        Return _SpawnParameters
      End Get
      Set(ByVal Value As SpawnParameters)
        _SpawnParameters = Value
      End Set
    End Property
    ''' <summary>
    ''' Set by Refresh from CustomMethods.PostInitialise, then checked for a message and for whether
    ''' it is a validation.
    ''' </summary>
    Friend Property CustomMethodResult() As Common.Structures.ICustomMethodResult
      Get
        Return _CustomMethodResult
      End Get
      Set(ByVal Value As Common.Structures.ICustomMethodResult)
        _CustomMethodResult = Value
      End Set
    End Property
    Friend Property IsCloseOnSave() As Boolean
      Get
        Return _IsCloseOnSave
      End Get
      Set(ByVal Value As Boolean)
        _IsCloseOnSave = Value
      End Set
    End Property
    Friend Property IsResetOnSave() As Boolean
      Get
        Return _IsResetOnSave
      End Get
      Set(ByVal Value As Boolean)
        _IsResetOnSave = Value
      End Set
    End Property
    ' -------------------------------------------------------------------------------------------
    ' Form Reference
    ' -------------------------------------------------------------------------------------------
    Friend ReadOnly Property Screen As Object
      Get
        ' DialogForm is returned typed as Object, so calls such as ActiveControl, GetNextControl
        ' and SelectNextControl made through Screen are late bound and resolved at run time.
        Return MyBase.DialogForm
      End Get
    End Property

    ' Used by editor screen to reference business logic class 
    ' Used by editor screen to reference settings 
    ' Used by editor screen to reference data binder class 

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

    Friend Overloads ReadOnly Property Fields As Fields
      Get
        ' Casts the base class's _fields to this screen's Fields type, so callers get the named
        ' controls without casting. It returns Nothing until Initialise has created _fields.
        Return CType(_fields, Fields)
      End Get
    End Property

    '' Used by controller class for controls using the Click event. 
    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        ' Compares the focused control by its Name string, so any focused control named
        ' "CancelButton" makes this true.
        Return Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

    Friend ReadOnly Property CustomMethods() As CustomMethods
      Get
        Return _customMethods
      End Get
    End Property

    Public Overrides Sub Initialise(ByVal spawnParameters As WinForms.Interfaces.ISpawnParameters)
      ' Stored before anything else, so the value is kept even when the permission check below
      ' ends Initialise early.
      Me.SpawnParameters = spawnParameters

      'This clears the isAbortAndClose in the base class IFormBaseConfiguration
      '  This is important because if the form throws an exception in the Initialise method that sets
      '  the AbortAndClose to true (this.SetAbortAndClose)
      '  then in the mainForm, when the Cache.Abort() method is called, the cache isn't cleared properly
      '  as the cache is never setup in its constructor (again because of the exception thrown in Initialise())
      MyBase.IsInitialised = False 'Restart initialisation for this screen
      MyBase.ClearAbortAndClose()

      ' Fixed dialog size in pixels for this screen.
      MyBase.DialogWidth = 1060 ' width of form (px)
      MyBase.DialogHeight = 864 'used for properties/settings form (have 2 tabs on screen)

      MyBase.ScreenName = "DBCaptionKeyword.Editor"
      MyBase.ScreenTitle = "Keywords"

      ' The permission is checked before the Try block. On AccessDenied the base AccessDenied is
      ' called and the Sub exits, so no helpers are created and the Finally block that reports
      ' critical errors never runs.
      If WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Version and Captions", False) = WinForms.Security.PermissionType.AccessDenied Then
        'Access denied to this screen
        MyBase.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Version and Captions"), "You do not have permission to access to this screen")
        Exit Sub
      End If

      Try


        ' Each helper is created only when its field is Nothing, so a repeated Initialise on the
        ' same instance reuses the existing objects. The order matters: the Controller constructor
        ' attaches MainCancelButton.Click, read from Fields, to BusinessLogic.CancelButton_Click,
        ' so Fields and BusinessLogic must exist before the Controller is built.
        If _fields Is Nothing Then _fields = New Fields(Me)
        '' Used by custom methods class for access to controls
        If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)

        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)

        ' Runs only after every helper exists, so custom methods can use Fields, DataBinder and
        ' BusinessLogic through this object.
        _customMethods.Initialise()

      Catch scrEx As Common.Structures.ScreenDataException
        ' A ScreenDataException carries its parameter text and a message for the user into the
        ' abort. Any other exception uses the general overload.
        MyBase.SetAbortAndClose(scrEx, scrEx.Message, scrEx.ParameterText, scrEx.UserErrorMessage)
      Catch ex As Exception
        MyBase.SetAbortAndClose(ex)
      Finally
        ' The abort flag was cleared at the start of Initialise, so only a failure from this run
        ' reaches the main form's critical error handler.
        If MyBase.IsAbortAndClose Then Main.MainForm.ScreenCriticalError(Me)
      End Try

    End Sub

    ''' <summary>
    ''' Tells each editor text box and its label, cast to BaseControl, to apply its own permission
    ''' type. Fields must already be populated by Initialise. A control added to Fields needs its
    ''' pair of lines here, or its permissions are never applied.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

      With Fields

        CType(.Html_BoldTextBox, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Html_BoldTextBox_Label, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Html_BulletPointTextBox, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Html_BulletPointTextBox_Label, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_CompanyNameTextBox, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_CompanyNameTextBox_Label, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_CompanyWebAddressTextBox, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_CompanyWebAddressTextBox_Label, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_ContactLinkTextBox, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_ContactLinkTextBox_Label, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_DoubleNewLineTextBox, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_DoubleNewLineTextBox_Label, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_FEIEEarningsThresholdTextBox, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_FEIEEarningsThresholdTextBox_Label, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_ForeignAssetThresholdTextBox, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_ForeignAssetThresholdTextBox_Label, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_FTEEarningsThresholdTextBox, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_FTEEarningsThresholdTextBox_Label, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_GivenGiftThresholdTextBox, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_GivenGiftThresholdTextBox_Label, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_HeadOfHouseholdDeductionTextBox, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_HeadOfHouseholdDeductionTextBox_Label, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_MarriedFilingJointlyDeductionTextBox, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_MarriedFilingJointlyDeductionTextBox_Label, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_MaxChildTaxCreditDependentAgeTextBox, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_MaxChildTaxCreditDependentAgeTextBox_Label, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_MaxDependentCountTextBox, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_MaxDependentCountTextBox_Label, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_MaxHeadOfHouseholdDependentAgeTextBox, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_MaxHeadOfHouseholdDependentAgeTextBox_Label, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_MaxHeadOfHouseholdDependentFTEAgeTextBox, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_MaxHeadOfHouseholdDependentFTEAgeTextBox_Label, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_MaxPropertyCountTextBox, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_MaxPropertyCountTextBox_Label, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_ReceivedCorporateGiftThresholdTextBox, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_ReceivedCorporateGiftThresholdTextBox_Label, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_ReceivedGiftThresholdTextBox, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_ReceivedGiftThresholdTextBox_Label, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_SingleNewLineTextBox, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_SingleNewLineTextBox_Label, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_SingleOrMarriedFilingSeparatelyDeductionTextBox, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_SingleOrMarriedFilingSeparatelyDeductionTextBox_Label, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_SpecifiedForeignFinancialAssetEndMFJTextBox, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_SpecifiedForeignFinancialAssetEndMFJTextBox_Label, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_SpecifiedForeignFinancialAssetThresholdTextBox, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_SpecifiedForeignFinancialAssetThresholdTextBox_Label, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_SpecifiedForeignFinancialAssetThresholdEndTextBox, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_SpecifiedForeignFinancialAssetThresholdEndTextBox_Label, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_SpecifiedForeignFinancialAssetThresholdMFJTextBox, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_SpecifiedForeignFinancialAssetThresholdMFJTextBox_Label, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_TaxYearTextBox, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_TaxYearTextBox_Label, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_TripleNewLineTextBox, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_TripleNewLineTextBox_Label, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_YouTextBox, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.Keyword_YouTextBox_Label, WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()

      End With

    End Sub

    ''' <summary>
    ''' The order matters here. Refresh runs while IsInitialised is still False, so its first-pass
    ''' work (clearing controls and PostInitialise) happens. SetControlInitialValues follows, and
    ''' only then is the screen marked initialised, so later Refresh calls skip that work.
    ''' </summary>
    Public Overrides Sub ShowScreen()

      WinForms.Settings.WFSV.IsSuppressEvents = True



      WinForms.Settings.WFSV.IsSuppressEvents = False

      Me.Refresh()

      '' set the default control values
      Me.DataBinder.SetControlInitialValues()

      MyBase.IsInitialised = True

    End Sub


    ''' <summary>
    ''' On the first call, IsInitialised is False, so RefreshControls sets every text box to Nothing
    ''' and resets IsDirty. Later calls refresh only when IsDirty is True. In that case
    ''' RefreshControls skips the clearing branch, because it checks IsInitialised itself, and only
    ''' resets IsDirty.
    ''' </summary>
    Public Overrides Sub Refresh()
      Try

        'Refresh only if this screen is being initialised or the controls are dirty
        If Not Me.IsInitialised OrElse _dataBinder.IsDirty Then
          _dataBinder.RefreshControls()
        End If

        'Ensure we only invoke once
        MyBase.IsContentShowing = True


        ' PostInitialise runs only on the first refresh, before ShowScreen sets IsInitialised.
        If Not MyBase.IsInitialised Then
          'The screen must be initialised (ie first refresh)
          CustomMethodResult = _customMethods.PostInitialise()
          ' Only a result with a message changes the flow. A validation message is shown in an OK
          ' box, the screen validates and closes, and Exit Try skips focus selection and the menu
          ' refresh. Any other message becomes a ScreenDataException, which the Catch below turns
          ' into an abort.
          If CustomMethodResult.HasMessage Then
            'Display a message - and then abend or validate and close
            If CustomMethodResult.IsValidation Then
              WinForms.Helpers.MessageBoxHelper.ShowOK(CustomMethodResult.Message)
              MyBase.ValidateAndClose()
              Exit Try
            Else
              Throw New Common.Structures.ScreenDataException(CustomMethodResult)
            End If
          End If
        End If

        ' Selection happens on every refresh that does not exit early, not only the first.
        Me.SelectInitialControl()

        ' The main form's menu items are refreshed only when the shared helper flag asks for it.
        If Common.Helpers.RENNONOR.IsRefreshMenuCount Then
          Main.MainForm.RefreshMenuItems()
        End If

      Catch scrEx As Common.Structures.ScreenDataException
        MyBase.SetAbortAndClose(scrEx, scrEx.Message, scrEx.ParameterText, scrEx.UserErrorMessage)
      Catch ex As Exception
        MyBase.SetAbortAndClose(ex)
      Finally
        ' Unlike Initialise, this also needs IsNotValidation, so an abort that the base marks as a
        ' validation close is not reported to the main form as a critical error.
        If MyBase.IsAbortAndClose AndAlso MyBase.IsNotValidation Then
          Main.MainForm.ScreenCriticalError(Me)
        End If
      End Try


    End Sub


    '------------------------------------------------------------------------------
    Public Overrides Function GetScreenView() As WinForms.Layout.Panels.LayoutPanel
      ' The screen layout is built entirely by View, which was created in Initialise.
      Return _view.CreateScreen

    End Function


    Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
      ' Key presses are passed to BusinessLogic, so any key handling for this screen is found
      ' there.
      _businessLogic.KeyDown(key)
    End Sub


    ''' <summary>
    ''' This function is called during screen initialisation to select the initial control on the screen.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub SelectInitialControl()
      ' Focus is given and then Select is called. Nothing happens when no initial control has been
      ' set.
      If MyBase.InitialControl IsNot Nothing Then
        MyBase.InitialControl.Focus()
        MyBase.InitialControl.Select()
      End If
    End Sub


    ''' <summary>
    ''' Gets the next control. see SelectNextControl
    ''' </summary>
    ''' <param name="currentControl">The current control.</param>
    ''' <param name="isForward">if set to <c>true</c> [is forward].</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
      'Increase current index to avoid infinite loop
      currentIndex += 1

      'If limit exceeded then abandon
      If currentIndex > limit Then Return Nothing

      ' Asks the form for the next control in tab order. A control whose TabStop is False, such as
      ' a panel, is skipped by recursing from it. currentIndex rises by one per call. With the
      ' defaults, starting from 0, up to 50 lookups are made, and the 51st call returns Nothing,
      ' so a long or cyclic chain of non-tab-stop controls cannot recurse forever.
      Dim nextCtrl As Control = Screen.GetNextControl(currentControl, isForward)

      ' Indirect recursion to deal with Panels which are excessive tabstops 
      If nextCtrl IsNot Nothing AndAlso Not nextCtrl.TabStop Then Return Me.GetNextControl(nextCtrl, isForward, currentIndex, limit)

      ' This is either a tab-stop control or Nothing when the form has no next control.
      Return nextCtrl

    End Function


    ''' <summary>
    ''' Selects the next control. 
    ''' If the current control is the last in the Tab order, then we need to go
    ''' up to the next screen.
    ''' </summary>
    ''' <param name="currentControl">The current control.</param>
    ''' <param name="isForward">if set to <c>true</c> [is forward].</param>
    ''' <remarks></remarks>
    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)

      ' Uses the Windows Forms SelectNextControl with tabStopOnly, nested and wrap all True.
      ' Controls without TabStop are skipped, controls inside containers are included, and moving
      ' past the last control wraps to the first one on this form.
      Screen.SelectNextControl(currentControl, isForward, True, True, True)


    End Sub


  End Class

End Namespace
