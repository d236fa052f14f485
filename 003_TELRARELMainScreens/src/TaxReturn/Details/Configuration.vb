' Sets up, shows and refreshes the "TaxReturn.Details" screen within the RalnoRo WinForms screen
' framework. Initialise checks the user's permission type for the "TDO Submissions" security
' group, builds the Fields, CustomMethods, DataBinder, BusinessLogic, Controller and View helpers
' if they do not exist yet, loads initial data, selects the default tab and builds the view.
' ShowScreen clears every cached data item, filter selection and grid while IsSuppressEvents is
' True, then calls Refresh. Refresh reloads bound controls when needed, sets the state-dependent
' button captions and runs the permission and grid work for the selected tab only. Exceptions in
' Initialise and Refresh become an abort-and-close state that is handed to
' MainForm.ScreenCriticalError, and the remaining members forward keys, tab navigation and focus
' moves to the helpers or the content panel.
Option Explicit On
Imports RalnoRo.WinForms
Imports TELRAREL.Common 
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Layout.Panels 

Namespace TaxReturn.Details

#Region "Screen Log Record"

''' <summary>
''' Holds the screen's flags and helper objects that the framework reaches through the overridden
''' members; each helper is constructed with Me, so all of them work against this one instance.
''' </summary>
Public Class Configuration
Inherits RalnoRo.WinForms.Base.Configuration

#Region "MemberVariables"
     
    ''' <summary>
    ''' Refresh sets this True immediately before the TaxReturn_WinScreen tab's filter check and
    ''' reload, and sets it back to False immediately after that block.
    ''' </summary>
    Public Property IsScreenTabFilterRefreshInProgress As Boolean = False
    ''' <summary>
    ''' Initialise resets this to False, and Refresh sets it True only after the TaxReturn_WinScreen
    ''' grid refresh finishes without an abort; while it is False, the next Refresh on that tab
    ''' reloads the tab filters even if their data still validates.
    ''' </summary>
    Public Property TaxReturn_WinScreenTab_IsInitialised As Boolean = False
    Private _SpawnParameters As SpawnParameters
    Private _CustomMethodResult As ICustomMethodResult
#End Region

#Region "Properties"
    ''' <summary>
    ''' Initialise fills this by casting the framework's ISpawnParameters to this screen's
    ''' SpawnParameters type, so the caller must pass that type or the cast throws.
    ''' </summary>
    Public Property SpawnParameters As SpawnParameters
        Get
            Return _SpawnParameters
        End Get
        Set(value As SpawnParameters)
            _SpawnParameters = value
        End Set
    End Property
    ''' <summary>
    ''' Refresh overwrites this with the result of CustomMethods.PostRefresh and reads it at once to
    ''' decide whether to throw a ScreenDataException or show a message.
    ''' </summary>
    Friend Property CustomMethodResult As ICustomMethodResult
        Get
            Return _CustomMethodResult
        End Get
        Set(value As ICustomMethodResult)
            _CustomMethodResult = value
        End Set
    End Property
    ''' <summary>
    ''' Looks up the content panel by its constant id on every access and does not cache it; because
    ''' the type is Object, later uses of ActiveControl, GetNextControl and SelectNextControl on it
    ''' are late-bound and resolved at run time.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
        Get
            Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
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
    ''' <summary>
    ''' Casts _fields to this screen's Fields type on every access; it yields Nothing while _fields
    ''' is unset, and CType throws InvalidCastException if _fields holds an unrelated type.
    ''' </summary>
    Friend ReadOnly Property Fields As Fields
        Get
            Return CType(_fields, Screens.TaxReturn.Details.Fields)
        End Get
    End Property
    ''' <summary>
    ''' Compares the name of the content panel's focused control with "CancelButton"; this needs a
    ''' focused control inside the panel, because the late-bound Name read is made on ActiveControl
    ''' directly.
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    Friend ReadOnly Property CustomMethods As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property

#End Region

#Region "Members"
    ''' <summary>
    ''' Initialise creates these helpers once and keeps them, because each is constructed only while
    ''' it is still Nothing.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods
#End Region

#Region "Initialisation"
    ''' <summary>
    ''' Resets IsInitialised and the TaxReturn_WinScreen tab flag first, so the first Refresh after
    ''' any Initialise reloads all controls and the tab filters.
    ''' </summary>
    Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
        Me.SpawnParameters = CType(spawnParameters, Screens.TaxReturn.Details.SpawnParameters)
        IsInitialised = False
        ' Navigation / Sub - Screen Initialisation 
        TaxReturn_WinScreenTab_IsInitialised = False

        ' Clears any abort left from an earlier run, so the Finally block below reports only
        ' failures from this call.
        ClearAbortAndClose()
        ScreenName = "TaxReturn.Details"
        ScreenTitle = "TDO Submission Details" '  Screen Title - Applied to Application Window and Screen Window
        ' The permission check runs before the Try block; on AccessDenied the method reports the
        ' denial and returns before any helper is built, so Fields stays Nothing and the Finally
        ' block's critical-error call is not reached.
        If Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
            AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen", "Initialise")
            Return
        End If
        Try

            ' Shared (Screen and Sub Screen)
            If _fields Is Nothing Then _fields = New Fields(Me)
            ' Every helper check keeps an existing instance, so a repeated Initialise reuses the
            ' same helpers and whatever state they hold, while only the data load, the default tab
            ' and the view setup are run again.
            If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

            ' The default tab is selected and the view is built only after the initial data load
            ' returns; an exception from the load skips both and goes straight to the Catch
            ' blocks.
            _customMethods.Initialise() ' Initial Loading of Data - Shared (Screen and Sub Screen)
            Fields.Tabs.SelectDefaultTab
            ' GetScreenView relies on the _view created here, so Initialise must complete before
            ' the framework asks for the screen view.
            _view.Initialise() '  Screen Json Controls 

        Catch ex As ScreenDataException
            ' A ScreenDataException passes its own message, parameter text and user-facing error
            ' message into the abort state; any other exception is recorded by the single-argument
            ' overload.
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            ' Runs on success and on failure, and reports a critical error to MainForm only when
            ' one of the Catch blocks recorded an abort.
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try
    End Sub
#End Region

#Region "ApplyInitialPermissions"
    ''' <summary>
    ''' Calls ApplyPermissionType on each listed field control, label, button, tab and filter combo
    ''' in turn; a control left out of this list is never touched by this method, so a control newly
    ''' added to Fields needs its own line here.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
        With Fields
             .AddedDateTimeTextBox.ControlPermissions.ApplyPermissionType
            .AddedDateTimeTextBox_Label.ControlPermissions.ApplyPermissionType
            .AdminUserDisplayNameTextBox.ControlPermissions.ApplyPermissionType
            .AdminUserDisplayNameTextBox_Label.ControlPermissions.ApplyPermissionType
            .CalcFFEligibilityReviewStatusNameTextBox.ControlPermissions.ApplyPermissionType
            .CalcFFEligibilityReviewStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType
            .CalcFrontLoadReviewStatusNameTextBox.ControlPermissions.ApplyPermissionType
            .CalcFrontLoadReviewStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType
            .CCHBusinessUnitNameTextBox.ControlPermissions.ApplyPermissionType
            .CCHBusinessUnitNameTextBox_Label.ControlPermissions.ApplyPermissionType
            .CCHConfigurationSetNameTextBox.ControlPermissions.ApplyPermissionType
            .CCHConfigurationSetNameTextBox_Label.ControlPermissions.ApplyPermissionType
            .CCHExportStatusNameTextBox.ControlPermissions.ApplyPermissionType
            .CCHExportStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType
            .CCHOfficeNameTextBox.ControlPermissions.ApplyPermissionType
            .CCHOfficeNameTextBox_Label.ControlPermissions.ApplyPermissionType
            .CCHReturnGroupNameTextBox.ControlPermissions.ApplyPermissionType
            .CCHReturnGroupNameTextBox_Label.ControlPermissions.ApplyPermissionType
            .CCHReturnIDTextBox.ControlPermissions.ApplyPermissionType
            .CCHReturnIDTextBox_Label.ControlPermissions.ApplyPermissionType
            .CCHReturnVersionTextBox.ControlPermissions.ApplyPermissionType
            .CCHReturnVersionTextBox_Label.ControlPermissions.ApplyPermissionType
            .ClientFullNameTextBox.ControlPermissions.ApplyPermissionType
            .ClientFullNameTextBox_Label.ControlPermissions.ApplyPermissionType
            .ConfirmedDateTimeTextBox.ControlPermissions.ApplyPermissionType
            .ConfirmedDateTimeTextBox_Label.ControlPermissions.ApplyPermissionType
            .CountryNameTextBox.ControlPermissions.ApplyPermissionType
            .CountryNameTextBox_Label.ControlPermissions.ApplyPermissionType
             .FFEligibilityReviewStatusIDComboBox.ControlPermissions.ApplyPermissionType
             .FrontLoaderUIDComboBox.ControlPermissions.ApplyPermissionType
            .FrontLoaderUIDComboBox_Label.ControlPermissions.ApplyPermissionType
             .FrontLoadReviewStatusIDComboBox.ControlPermissions.ApplyPermissionType
            .MissingInfoNotesTextBox.ControlPermissions.ApplyPermissionType
            .MissingInfoNotesTextBox_Label.ControlPermissions.ApplyPermissionType
            .OfficeNameTextBox.ControlPermissions.ApplyPermissionType
            .OfficeNameTextBox_Label.ControlPermissions.ApplyPermissionType
            .SalesPersonUserDisplayNameTextBox.ControlPermissions.ApplyPermissionType
            .SalesPersonUserDisplayNameTextBox_Label.ControlPermissions.ApplyPermissionType
            .SentToCCHTextTextBox.ControlPermissions.ApplyPermissionType
            .SentToCCHTextTextBox_Label.ControlPermissions.ApplyPermissionType
            .SignerUserDisplayNameTextBox.ControlPermissions.ApplyPermissionType
            .SignerUserDisplayNameTextBox_Label.ControlPermissions.ApplyPermissionType
            .TaxContactUserDisplayNameTextBox.ControlPermissions.ApplyPermissionType
            .TaxContactUserDisplayNameTextBox_Label.ControlPermissions.ApplyPermissionType
            .TaxReturnNotesTextBox.ControlPermissions.ApplyPermissionType
            .TaxReturnNotesTextBox_Label.ControlPermissions.ApplyPermissionType
            .TaxReturnStatusNameTextBox.ControlPermissions.ApplyPermissionType
            .TaxReturnStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType
            .TaxReturnTypeFullNameTextBox.ControlPermissions.ApplyPermissionType
            .TaxReturnTypeFullNameTextBox_Label.ControlPermissions.ApplyPermissionType
            .TaxYearTextBox.ControlPermissions.ApplyPermissionType
            .TaxYearTextBox_Label.ControlPermissions.ApplyPermissionType
            .BFR_YNAnswerNameTextBox.ControlPermissions.ApplyPermissionType
            .BFR_YNAnswerNameTextBox_Label.ControlPermissions.ApplyPermissionType
            .CalcChildTaxCreditStatusNameTextBox.ControlPermissions.ApplyPermissionType
            .CalcChildTaxCreditStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType
            .CalcFilingStatusNameTextBox.ControlPermissions.ApplyPermissionType
            .CalcFilingStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType
            .CalcForeignTaxStatusNameTextBox.ControlPermissions.ApplyPermissionType
            .CalcForeignTaxStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType
            .CalcResidenceStatusNameTextBox.ControlPermissions.ApplyPermissionType
            .CalcResidenceStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType
            .CalcSpouseForeignTaxStatusNameTextBox.ControlPermissions.ApplyPermissionType
            .CalcSpouseForeignTaxStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType
            .CalcSpouseResidenceStatusNameTextBox.ControlPermissions.ApplyPermissionType
            .CalcSpouseResidenceStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType
            .CapitalGainQtyTextBox.ControlPermissions.ApplyPermissionType
            .CapitalGainQtyTextBox_Label.ControlPermissions.ApplyPermissionType
             .CapitalGainYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType
            .CapitalGainYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType
            .ChildTaxCreditNotesTextBox.ControlPermissions.ApplyPermissionType
            .ChildTaxCreditNotesTextBox_Label.ControlPermissions.ApplyPermissionType
             .ChildTaxCreditStatusIDComboBox.ControlPermissions.ApplyPermissionType
            .CompositeMaritalStatusTextTextBox.ControlPermissions.ApplyPermissionType
            .CompositeMaritalStatusTextTextBox_Label.ControlPermissions.ApplyPermissionType
            .FBARQtyTextBox.ControlPermissions.ApplyPermissionType
            .FBARQtyTextBox_Label.ControlPermissions.ApplyPermissionType
             .FBARYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType
            .FBARYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType
            .FEIEYear1TextBox.ControlPermissions.ApplyPermissionType
            .FEIEYear1TextBox_Label.ControlPermissions.ApplyPermissionType
            .FilingNotesTextBox.ControlPermissions.ApplyPermissionType
            .FilingNotesTextBox_Label.ControlPermissions.ApplyPermissionType
             .FilingStatusIDComboBox.ControlPermissions.ApplyPermissionType
            .ForeignTaxNotesTextBox.ControlPermissions.ApplyPermissionType
            .ForeignTaxNotesTextBox_Label.ControlPermissions.ApplyPermissionType
             .ForeignTaxStatusIDComboBox.ControlPermissions.ApplyPermissionType
            .Form3520QtyTextBox.ControlPermissions.ApplyPermissionType
            .Form3520QtyTextBox_Label.ControlPermissions.ApplyPermissionType
             .Form3520YNAnswerIDComboBox.ControlPermissions.ApplyPermissionType
            .Form3520YNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType
            .Form5471QtyTextBox.ControlPermissions.ApplyPermissionType
            .Form5471QtyTextBox_Label.ControlPermissions.ApplyPermissionType
             .Form5471YNAnswerIDComboBox.ControlPermissions.ApplyPermissionType
            .Form5471YNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType
            .Form8621QtyTextBox.ControlPermissions.ApplyPermissionType
            .Form8621QtyTextBox_Label.ControlPermissions.ApplyPermissionType
             .Form8621YNAnswerIDComboBox.ControlPermissions.ApplyPermissionType
            .Form8621YNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType
            .Form8858QtyTextBox.ControlPermissions.ApplyPermissionType
            .Form8858QtyTextBox_Label.ControlPermissions.ApplyPermissionType
             .Form8858YNAnswerIDComboBox.ControlPermissions.ApplyPermissionType
            .Form8858YNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType
            .Form8865QtyTextBox.ControlPermissions.ApplyPermissionType
            .Form8865QtyTextBox_Label.ControlPermissions.ApplyPermissionType
             .Form8865YNAnswerIDComboBox.ControlPermissions.ApplyPermissionType
            .Form8865YNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType
            .Form8938QtyTextBox.ControlPermissions.ApplyPermissionType
            .Form8938QtyTextBox_Label.ControlPermissions.ApplyPermissionType
             .Form8938YNAnswerIDComboBox.ControlPermissions.ApplyPermissionType
            .Form8938YNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType
             .FTCPaymentTypeIDComboBox.ControlPermissions.ApplyPermissionType
            .FTCPaymentTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType
            .GreenCard_YNAnswerNameTextBox.ControlPermissions.ApplyPermissionType
            .GreenCard_YNAnswerNameTextBox_Label.ControlPermissions.ApplyPermissionType
            .HasChildTaxCreditQualifyingDependent_YNAnswerNameTextBox.ControlPermissions.ApplyPermissionType
            .HasChildTaxCreditQualifyingDependent_YNAnswerNameTextBox_Label.ControlPermissions.ApplyPermissionType
            .HasHeadOfHouseholdQualifyingDependent_YNAnswerNameTextBox.ControlPermissions.ApplyPermissionType
            .HasHeadOfHouseholdQualifyingDependent_YNAnswerNameTextBox_Label.ControlPermissions.ApplyPermissionType
            .InclSpouse_YNAnswerNameTextBox.ControlPermissions.ApplyPermissionType
            .InclSpouse_YNAnswerNameTextBox_Label.ControlPermissions.ApplyPermissionType
            .IRSConsent2_YNAnswerNameTextBox.ControlPermissions.ApplyPermissionType
            .IRSConsent2_YNAnswerNameTextBox_Label.ControlPermissions.ApplyPermissionType
            .IsStreamlineProcessCheckBox.ControlPermissions.ApplyPermissionType
            .IsStreamlineProcessCheckBox_Label.ControlPermissions.ApplyPermissionType
            .IsTreatyResourcingCheckBox.ControlPermissions.ApplyPermissionType
            .IsTreatyResourcingCheckBox_Label.ControlPermissions.ApplyPermissionType
            .NationalityFullNameTextBox.ControlPermissions.ApplyPermissionType
            .NationalityFullNameTextBox_Label.ControlPermissions.ApplyPermissionType
            .NationalityIsBFRApproved_YNAnswerNameTextBox.ControlPermissions.ApplyPermissionType
            .NationalityIsBFRApproved_YNAnswerNameTextBox_Label.ControlPermissions.ApplyPermissionType
            .NonUSDaysFullTextTextBox.ControlPermissions.ApplyPermissionType
            .NonUSDaysFullTextTextBox_Label.ControlPermissions.ApplyPermissionType
            .NonUSEmployment_YNAnswerNameTextBox.ControlPermissions.ApplyPermissionType
            .NonUSEmployment_YNAnswerNameTextBox_Label.ControlPermissions.ApplyPermissionType
            .NonUSSelfEmployment_YNAnswerNameTextBox.ControlPermissions.ApplyPermissionType
            .NonUSSelfEmployment_YNAnswerNameTextBox_Label.ControlPermissions.ApplyPermissionType
            .NonUSUSDTaxAmtTextBox.ControlPermissions.ApplyPermissionType
            .NonUSUSDTaxAmtTextBox_Label.ControlPermissions.ApplyPermissionType
            .OtherParticularsNotesTextBox.ControlPermissions.ApplyPermissionType
            .OtherParticularsNotesTextBox_Label.ControlPermissions.ApplyPermissionType
            .ProjectComplexityNameTextBox.ControlPermissions.ApplyPermissionType
            .ProjectComplexityNameTextBox_Label.ControlPermissions.ApplyPermissionType
             .ProjectTypeIDComboBox.ControlPermissions.ApplyPermissionType
            .ProjectTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType
            .RentalPropertyQtyTextBox.ControlPermissions.ApplyPermissionType
            .RentalPropertyQtyTextBox_Label.ControlPermissions.ApplyPermissionType
             .RentalPropertyYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType
            .RentalPropertyYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType
            .ResidenceNotesTextBox.ControlPermissions.ApplyPermissionType
            .ResidenceNotesTextBox_Label.ControlPermissions.ApplyPermissionType
             .ResidenceStatusIDComboBox.ControlPermissions.ApplyPermissionType
            .SBFR_YNAnswerNameTextBox.ControlPermissions.ApplyPermissionType
            .SelfEmploymentQtyTextBox.ControlPermissions.ApplyPermissionType
            .SelfEmploymentQtyTextBox_Label.ControlPermissions.ApplyPermissionType
             .SelfEmploymentYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType
            .SelfEmploymentYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType
            .SpouseAmericanOrGreenCard_YNAnswerNameTextBox.ControlPermissions.ApplyPermissionType
            .SpouseAmericanOrGreenCard_YNAnswerNameTextBox_Label.ControlPermissions.ApplyPermissionType
            .SpouseFEIEYearTextBox.ControlPermissions.ApplyPermissionType
             .SpouseForeignTaxStatusIDComboBox.ControlPermissions.ApplyPermissionType
            .SpouseNationalityIsBFRApproved_YNAnswerNameTextBox.ControlPermissions.ApplyPermissionType
            .SpouseNonUSDaysFullTextTextBox.ControlPermissions.ApplyPermissionType
            .SpouseNonUSUSDTaxAmtTextBox.ControlPermissions.ApplyPermissionType
             .SpouseResidenceStatusIDComboBox.ControlPermissions.ApplyPermissionType
            .SpouseUSDepartureDateTextBox.ControlPermissions.ApplyPermissionType
            .SUSR_YNAnswerNameTextBox.ControlPermissions.ApplyPermissionType
            .USDepartureDate1TextBox.ControlPermissions.ApplyPermissionType
            .USDepartureDate1TextBox_Label.ControlPermissions.ApplyPermissionType
            .USEmployment_YNAnswerNameTextBox.ControlPermissions.ApplyPermissionType
            .USEmployment_YNAnswerNameTextBox_Label.ControlPermissions.ApplyPermissionType
            .USR_YNAnswerNameTextBox.ControlPermissions.ApplyPermissionType
            .USR_YNAnswerNameTextBox_Label.ControlPermissions.ApplyPermissionType
            .USRetirement_YNAnswerNameTextBox.ControlPermissions.ApplyPermissionType
            .USRetirement_YNAnswerNameTextBox_Label.ControlPermissions.ApplyPermissionType
            .USSelfEmployment_YNAnswerNameTextBox.ControlPermissions.ApplyPermissionType
            .USSelfEmployment_YNAnswerNameTextBox_Label.ControlPermissions.ApplyPermissionType


             .CCHResponseTextTextBox.ControlPermissions.ApplyPermissionType

             ' Action buttons, then tabs with their save buttons and the TaxReturn_WinScreen
             ' filter combo, follow the data fields and go through the same ApplyPermissionType
             ' call.
             .DeleteButton.ControlPermissions.ApplyPermissionType
             .ConfirmButton.ControlPermissions.ApplyPermissionType
             .CompleteButton.ControlPermissions.ApplyPermissionType
             .CancelTaxReturnButton.ControlPermissions.ApplyPermissionType
             .EditTaxReturnFileButton.ControlPermissions.ApplyPermissionType
             .ViewChangeLogButton.ControlPermissions.ApplyPermissionType
             .ViewProjectButton.ControlPermissions.ApplyPermissionType
             .ExportFrontloadChecklistButton.ControlPermissions.ApplyPermissionType
             .Main_MarkAsReadyToSendToCCHButton.ControlPermissions.ApplyPermissionType
             .Main_EditClientButton.ControlPermissions.ApplyPermissionType
             .Main_ResetCCHExportStatusButton.ControlPermissions.ApplyPermissionType
             .TaxReturnComplexity_TaxReturnComplexity_RefreshButton.ControlPermissions.ApplyPermissionType

             .MainTab.ControlPermissions.ApplyPermissionType
             .MainSaveButton.ControlPermissions.ApplyPermissionType
             .FilingTab.ControlPermissions.ApplyPermissionType
             .FilingSaveButton.ControlPermissions.ApplyPermissionType
             .TaxReturnComplexityTab.ControlPermissions.ApplyPermissionType
             .TaxReturnComplexitySaveButton.ControlPermissions.ApplyPermissionType
             .CCHExportErrorTab.ControlPermissions.ApplyPermissionType
             .TaxReturn_WinScreenTab.ControlPermissions.ApplyPermissionType
             .TaxReturn_WinScreen_QuestionIDFilterComboBox.ControlPermissions.ApplyPermissionType
        End With
    End Sub
#End Region

#Region "Events"
    ''' <summary>
    ''' Prepares a fresh display: it clears every cache, filter and grid, then calls Refresh and
    ''' records initial control values, and it marks the screen initialised only after both steps.
    ''' </summary>
    Public Overrides Sub ShowScreen()

        ' Tab drawing is suspended before the resets; Refresh suspends drawing again and calls
        ' ResumeDrawing near its end.
        Me.Fields.Tabs.SuspendDrawing()


        ' The resets below run while IsSuppressEvents is True, which covers the filter combo's
        ' SelectedValue change and both grid Clear calls; the flag is set False again before
        ' Refresh, so the refresh itself runs with events enabled.
        Settings.WFSV.IsSuppressEvents = True
        ' Each screen, combo, filter and grid cache item is set to Nothing, so nothing cached for
        ' an earlier display is left when Refresh reloads.
        SCREENDATA.CacheItem = Nothing
        
        TAB_TAXRETURN_WINSCREEN_FILTER_DATA.QuestionID_CACHEITEM = Nothing

        ' The filter combo selection is cleared together with its cache item above, so the
        ' TaxReturn_WinScreen tab starts with no question filter selected.
        Me.Fields.TaxReturn_WinScreen_QuestionIDFilterComboBox.SelectedValue = Nothing
        SCREENDATA.FFEligibilityReviewStatusIDComboBox_CACHEITEM = Nothing
        SCREENDATA.FrontLoaderUIDComboBox_CACHEITEM = Nothing
        SCREENDATA.FrontLoadReviewStatusIDComboBox_CACHEITEM = Nothing
        SCREENDATA.CapitalGainYNAnswerIDComboBox_CACHEITEM = Nothing
        SCREENDATA.ChildTaxCreditStatusIDComboBox_CACHEITEM = Nothing
        SCREENDATA.FBARYNAnswerIDComboBox_CACHEITEM = Nothing
        SCREENDATA.FilingStatusIDComboBox_CACHEITEM = Nothing
        SCREENDATA.ForeignTaxStatusIDComboBox_CACHEITEM = Nothing
        SCREENDATA.Form3520YNAnswerIDComboBox_CACHEITEM = Nothing
        SCREENDATA.Form5471YNAnswerIDComboBox_CACHEITEM = Nothing
        SCREENDATA.Form8621YNAnswerIDComboBox_CACHEITEM = Nothing
        SCREENDATA.Form8858YNAnswerIDComboBox_CACHEITEM = Nothing
        SCREENDATA.Form8865YNAnswerIDComboBox_CACHEITEM = Nothing
        SCREENDATA.Form8938YNAnswerIDComboBox_CACHEITEM = Nothing
        SCREENDATA.FTCPaymentTypeIDComboBox_CACHEITEM = Nothing
        SCREENDATA.ProjectTypeIDComboBox_CACHEITEM = Nothing
        SCREENDATA.RentalPropertyYNAnswerIDComboBox_CACHEITEM = Nothing
        SCREENDATA.ResidenceStatusIDComboBox_CACHEITEM = Nothing
        SCREENDATA.SelfEmploymentYNAnswerIDComboBox_CACHEITEM = Nothing
        SCREENDATA.SpouseForeignTaxStatusIDComboBox_CACHEITEM = Nothing
        SCREENDATA.SpouseResidenceStatusIDComboBox_CACHEITEM = Nothing

        TaxReturnComplexityGrid_DATA.CacheItem = Nothing
        TaxReturnComplexityGrid_DATA.OverrideProjectComplexityID_CACHEITEM = Nothing
        ' Each grid is emptied at the same time as its data cache, so rows from an earlier display
        ' are gone before the tab's grid refresh runs.
        Me.Fields.TaxReturnComplexityGrid.Clear

        TaxReturn_WinScreenGrid_DATA.CacheItem = Nothing
        Me.Fields.TaxReturn_WinScreenGrid.Clear

        Settings.WFSV.IsSuppressEvents = False

        ' On the first show after Initialise, IsInitialised is still False here, so Refresh always
        ' runs RefreshControls; SetControlInitialValues runs on the refreshed controls, and only
        ' then is IsInitialised set True.
        Refresh()
        DataBinder.SetControlInitialValues()
        IsInitialised = True
    End Sub

    ''' <summary>
    ''' Brings controls, captions, tab content, state and focus up to date; any exception or
    ''' PostRefresh failure is turned into an abort that the Finally block reports.
    ''' </summary>
    Public Overrides Sub Refresh()
        Try
            Fields.Tabs.SuspendDrawing()
            ' Reloads the controls if any one condition holds. For example, IsInitialised True,
            ' IsDirty False and SCREENDATA.IsValid True skips the reload, while IsInitialised
            ' False (the first show) or IsDirty True forces it.
            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then _dataBinder.RefreshControls()
            IsContentShowing = True

            ' Each of the three captions is first set to its default and changes only when the
            ' record reports the opposite state: IsConfirmed gives "Re-Open", IsComplete gives
            ' "Un-Finish" and IsCancelled gives "Un-Cancel"; otherwise the default stays.
            Me.Fields.ConfirmButton.Caption = "Submit"
            If Me.Fields.IsNotConfirmed Then
                Me.Fields.ConfirmButton.Caption = "Submit"
            End If
            If Me.Fields.IsConfirmed Then
                Me.Fields.ConfirmButton.Caption = "Re-Open"
            End If

            Me.Fields.CompleteButton.Caption = "Finish"
            If Me.Fields.IsNotComplete Then
                Me.Fields.CompleteButton.Caption = "Finish"
            End If
            If Me.Fields.IsComplete Then
                Me.Fields.CompleteButton.Caption = "Un-Finish"
            End If

            Me.Fields.CancelTaxReturnButton.Caption = "Cancel"
            If Me.Fields.IsNotCancelled Then
                Me.Fields.CancelTaxReturnButton.Caption = "Cancel"
            End If
            If Me.Fields.IsCancelled Then
                Me.Fields.CancelTaxReturnButton.Caption = "Un-Cancel"
            End If

            ' Only the selected tab gets its permission or grid refresh in this pass, and the
            ' CCHExportError tab has no extra step.
            Select Case Fields.Tabs.SelectedTab
                Case "Main"
                    _businessLogic.Main_RefreshControlPermissions()
                Case "Filing"
                    _businessLogic.Filing_RefreshControlPermissions()
                Case "TaxReturnComplexity"

                    ' IsContentShowing was set True earlier in this Try block, so the complexity
                    ' grids are refreshed here; if that refresh records an abort, Return skips the
                    ' rest of the method but the Finally block still runs and reports it.
                    If IsContentShowing Then
                        _businessLogic.RefreshGrids_TaxReturnComplexityTab
                    End If
                    If IsAbortAndClose Then Return

                        _businessLogic.TaxReturnComplexity_RefreshControlPermissions()
                Case "CCHExportError"


                Case "TaxReturn_WinScreen"
                        IsScreenTabFilterRefreshInProgress = True
                    ' The filters reload on the first visit to this tab after Initialise, or when
                    ' the filter data no longer validates against Fields; in all other cases the
                    ' current filter selections are kept and only the grid is refreshed.
                    If Not TaxReturn_WinScreenTab_IsInitialised OrElse Not TAB_TAXRETURN_WINSCREEN_FILTER_DATA.IsValid(Fields) Then
                    _dataBinder.RefreshTabFilters_TaxReturn_WinScreenTab()

                        End If
                        IsScreenTabFilterRefreshInProgress = False
                    If IsContentShowing Then
                        _businessLogic.RefreshGrids_TaxReturn_WinScreenTab()
                    End If
                    If IsAbortAndClose Then Return
                    ' Set only after the grid refresh finishes without an abort, so an aborted
                    ' first visit leaves the flag False.
                    TaxReturn_WinScreenTab_IsInitialised = True
            End Select

            ' The subtitle is recalculated on every refresh, whichever tab is selected, so it
            ' reflects the data just bound.
            Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle
            ' PostRefresh can stop the refresh: a screen-data failure is thrown as
            ' ScreenDataException and caught below as an abort, while a plain message is shown in
            ' an OK box before the rest of the refresh continues.
            CustomMethodResult = _customMethods.PostRefresh
            If CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(CustomMethodResult)
            If CustomMethodResult.HasMessage Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(CustomMethodResult.UserMessage)
            
            ' State, initial focus and the traffic light are refreshed after the tab-specific work
            ' and the PostRefresh handling; the menu items are refreshed only when the shared
            ' RENNONOR IsRefreshMenuCount flag is set.
            _businessLogic.RefreshState
            SelectInitialControl
            _businessLogic.ApplyTrafficLight()
            If TELRAREL.Common.Helpers.RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
            ' Matches the SuspendDrawing call at the start of this Try block and the one made by
            ' ShowScreen.
            Fields.Tabs.ResumeDrawing()
            
        Catch ex As ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            ' On an abort outside validation, the binder's dirty flag is cleared and the Main tab
            ' permissions are reapplied before the screen is reported to MainForm as a critical
            ' error.
            If IsAbortAndClose AndAlso IsNotValidation Then
                DataBinder.IsDirty = False
                BusinessLogic.Main_RefreshControlPermissions()
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Returns the layout panel built by the View helper, which exists only after Initialise has
    ''' run.
    ''' </summary>
    Public Overrides Function GetScreenView() As LayoutPanel
        Return _view.CreateScreen()
    End Function

    ''' <summary>
    ''' All key handling for the screen goes to BusinessLogic.KeyDown.
    ''' </summary>
    Public Overrides Sub KeyDown(key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    ''' <summary>
    ''' Does nothing until Fields and its Tabs exist, for example before Initialise or after it
    ''' returned early on AccessDenied.
    ''' </summary>
    Public Overrides Sub SelectNext()
        If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
            Fields.Tabs.SelectNext()
        End If
    End Sub
    
    Public Overrides Sub SelectPrevious()
        If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
            Fields.Tabs.SelectPrevious()
        End If
    End Sub

    ''' <summary>
    ''' A set InitialControl gets focus and is selected; otherwise focus goes to the first tab-stop
    ''' control in the content panel.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstControl()
        End If
    End Sub
    
    ''' <summary>
    ''' Asks the content panel for the control after currentControl and, while the result is not a
    ''' tab stop, repeats the lookup from that result, adding one to currentIndex each time.
    ''' Starting from the default 0, the first call uses index 1, and a call that reaches index 51
    ''' returns Nothing, so 50 non-tab-stop results in a row give Nothing. Nothing is also returned
    ''' when the panel has no further control.
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
        currentIndex += 1
        If currentIndex > limit Then Return Nothing
        Dim newControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
        If newControl IsNot Nothing AndAlso newControl.TabStop = False Then
            Return GetNextControl(currentControl:=newControl, isForward:=True, currentIndex:=currentIndex, limit:=limit)
        End If
        Return newControl
    End Function

    ''' <summary>
    ''' Uses the WinForms SelectNextControl with tab stops only, nested children included and
    ''' wrapping on, so moving past the last tab stop continues from the first one.
    ''' </summary>
    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal forward As Boolean)
        Screen.SelectNextControl(ctl:=currentControl, forward:=forward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub


    ''' <summary>
    ''' Passing the panel itself as the starting control makes the selection begin at the start of
    ''' its tab order; ResetSelection is called only when the control that ends up focused is a
    ''' NonMaskedTextBox.
    ''' </summary>
    Friend Sub SelectFirstControl()
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
        If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
            CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection
        End If
    End Sub
#End Region

End Class

#End Region

End Namespace
