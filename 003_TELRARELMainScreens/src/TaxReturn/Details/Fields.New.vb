Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports Telerik.WinControls.UI

Namespace TaxReturn.Details

  ''' <summary>
  ''' Builds every control, tab and grid of the tax return details screen (as Project.Details does):
  ''' the main and filing tabs show the return, the complexity tab and the sections tab hold one
  ''' grid each. Grid column names are the silos' field names; button names are the keys in Constants.
  ''' </summary>
  Partial Public Class Fields

    ''' <summary>
    ''' Instantiates and configures the whole screen in a fixed order, keeping only the
    ''' configuration argument as state. It builds the header labels, the five tabs and the action
    ''' buttons first. Then come the editors, most with a caption label, followed by each grid's
    ''' column definitions and then the grid itself. The tab strip that groups the tabs comes last.
    ''' Every control, tab and field grid column is tagged with the same security group string, and
    ''' display-only editors are also marked read-only at design level. Order matters at both ends:
    ''' _cfg must be set before the final call uses it, and the strip needs all five tabs to exist
    ''' already.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)

      ' The configuration is stored before any control is built because the very last statement,
      ' Tabs.UseCustomKeyHandlers(_cfg), reads it back from this field. If this assignment moved
      ' below that call, the tab strip would get whatever _cfg held beforehand instead of the
      ' argument passed to this constructor.
      _cfg = configuration

      ' The header uses three StyleHelper.GetFont sizes: 14 for this title, 12 for the subtitle
      ' and 8.25 for the user line. Both trailing flags are False for all three, so size is the
      ' only font difference between them. The title is the one header label given a fixed caption
      ' here, so changing the screen heading means changing this literal.
      HeaderPanelTitleLabel = New Labels.Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Tax Return Details"}
      ' Yellow sets the subtitle apart from the white title and user line. No Caption is assigned
      ' at construction, so the subtitle starts without the text that the title and user line
      ' receive here.
      HeaderPanelSubTitleLabel = New Labels.Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
      ' The user line is built once from the current user's DisplayName and UserRole joined by a
      ' spaced hyphen, so a display name A with role R reads "A - R". Because the string is joined
      ' here, it is a snapshot and does not follow any later change to the current user. AutoSize
      ' is off, so the label keeps whatever bounds it is given, and TopRight alignment pins the
      ' text to that area's top-right corner rather than shrinking the label to fit the text.
      HeaderPanelUserInfoLabel = New Labels.Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False,
        .Font = StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

      ' Each tab takes its Name from a TAB_ constant and its on-screen text from Caption. The two
      ' are independent, so a caption can change without affecting how the tab is identified.
      ' TAB_MAIN is reused as the second argument when the TabStrip is created at the end, which
      ' ties that argument to this tab's Name through the constant rather than a separate literal.
      MainTab = New RalnoRo.WinForms.Layout.Tabs.Tab With {.Name = TAB_MAIN, .Caption = "Main Details"}
      ' Every tab, button, label and editor built here goes into the literal group "TDO
      ' Submissions", and the field grid columns pass the same string. The literal is repeated per
      ' control rather than held in one constant. Moving the screen to another group therefore
      ' means editing each occurrence, and any missed occurrence leaves that control governed by a
      ' different group from its neighbours.
      MainTab.ControlPermissions.SecurityGroup = "TDO Submissions"
      FilingTab = New RalnoRo.WinForms.Layout.Tabs.Tab With {.Name = TAB_FILING, .Caption = "Filing"}
      FilingTab.ControlPermissions.SecurityGroup = "TDO Submissions"
      ' The word TaxReturnComplexity also prefixes this tab's Save, Cancel and Refresh buttons,
      ' its grid and that grid's column container. Searching for it finds every control built here
      ' that belongs to this tab.
      TaxReturnComplexityTab = New RalnoRo.WinForms.Layout.Tabs.Tab With {.Name = TAB_TAXRETURNCOMPLEXITY, .Caption = "Complexity"}
      TaxReturnComplexityTab.ControlPermissions.SecurityGroup = "TDO Submissions"
      ' The list handed to the TabStrip at the end names the tabs in the same order they are
      ' created here: Main, Filing, Complexity, CCH Export Errors, Sections. Adding a tab means
      ' both creating it here and inserting it into that list.
      CCHExportErrorTab = New RalnoRo.WinForms.Layout.Tabs.Tab With {.Name = TAB_CCHEXPORTERROR, .Caption = "CCH Export Errors"}
      CCHExportErrorTab.ControlPermissions.SecurityGroup = "TDO Submissions"
      ' This tab's caption reads "Sections", while its Name constant, its grid and the question
      ' filter combo all use TaxReturn_WinScreen. Code that finds the tab must use
      ' TAB_TAXRETURN_WINSCREEN, and the caption can change without affecting that lookup.
      TaxReturn_WinScreenTab = New RalnoRo.WinForms.Layout.Tabs.Tab With {.Name = TAB_TAXRETURN_WINSCREEN, .Caption = "Sections"}
      TaxReturn_WinScreenTab.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' Each of the main, filing and complexity tabs gets its own Save and Cancel pair, so the
      ' three Save buttons are separate objects with identical captions and heights. Save buttons
      ' are flagged IsDataAction and their Cancel partners are not. The Save buttons are also the
      ' only buttons here created without a Name. The ampersand in "&Save" and "&Cancel" is the
      ' WinForms access-key marker, placing the access key on S and C.
      MainSaveButton = New Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
      MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"
      ' All three Cancel buttons share the Name "CancelButton", so a name-based lookup finds that
      ' name three times. Which tab a Cancel belongs to is carried only by the field it is stored
      ' in: MainCancelButton, FilingCancelButton or TaxReturnComplexityCancelButton.
      MainCancelButton = New Buttons.Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
      MainCancelButton.ControlPermissions.SecurityGroup = "TDO Submissions"
      FilingSaveButton = New Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
      FilingSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"
      FilingCancelButton = New Buttons.Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
      FilingCancelButton.ControlPermissions.SecurityGroup = "TDO Submissions"
      ' The complexity tab's Save and Cancel are created here with the other two pairs, while its
      ' Refresh button comes later, after the Main_ buttons. Creation order in this constructor
      ' therefore does not group buttons by tab.
      TaxReturnComplexitySaveButton = New Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
      TaxReturnComplexitySaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"
      TaxReturnComplexityCancelButton = New Buttons.Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
      TaxReturnComplexityCancelButton.ControlPermissions.SecurityGroup = "TDO Submissions"
      ' From Delete onward, every toolbar button has an upper-case Name and the toolbar height of
      ' 29. IsDataAction is set on Delete, Confirm, Complete and Cancel Tax Return, and left off
      ' Files >>, Change Log, View Project and Frontload Checklist. The flag is set per button,
      ' and nothing here derives it from the caption or name, so a new button needs it chosen
      ' explicitly.
      DeleteButton = New Buttons.Button With {.Name = "DELETEBUTTON", .IsDataAction = True, .Caption = "Delete", .Height = 29, .DefaultTabStop = False}
      DeleteButton.ControlPermissions.SecurityGroup = "TDO Submissions"
      ConfirmButton = New Buttons.Button With {.Name = "CONFIRMBUTTON", .IsDataAction = True, .Caption = "Confirm", .Height = 29, .DefaultTabStop = False}
      ConfirmButton.ControlPermissions.SecurityGroup = "TDO Submissions"
      CompleteButton = New Buttons.Button With {.Name = "COMPLETEBUTTON", .IsDataAction = True, .Caption = "Complete", .Height = 29, .DefaultTabStop = False}
      CompleteButton.ControlPermissions.SecurityGroup = "TDO Submissions"
      ' Cancel Tax Return is a different control from the three "&Cancel" buttons. It has its own
      ' Name, CANCELTAXRETURNBUTTON, it carries IsDataAction, and its caption has no access-key
      ' ampersand.
      CancelTaxReturnButton = New Buttons.Button With {.Name = "CANCELTAXRETURNBUTTON", .IsDataAction = True, .Caption = "Cancel Tax Return", .Height = 29, .DefaultTabStop = False}
      CancelTaxReturnButton.ControlPermissions.SecurityGroup = "TDO Submissions"
      EditTaxReturnFileButton = New Buttons.Button With {.Name = "EDITTAXRETURNFILEBUTTON", .Caption = "Files >>", .Height = 29, .DefaultTabStop = False}
      EditTaxReturnFileButton.ControlPermissions.SecurityGroup = "TDO Submissions"
      ViewChangeLogButton = New Buttons.Button With {.Name = "VIEWCHANGELOGBUTTON", .Caption = "Change Log", .Height = 29, .DefaultTabStop = False}
      ViewChangeLogButton.ControlPermissions.SecurityGroup = "TDO Submissions"
      ViewProjectButton = New Buttons.Button With {.Name = "VIEWPROJECTBUTTON", .Caption = "View Project", .Height = 29, .DefaultTabStop = False}
      ViewProjectButton.ControlPermissions.SecurityGroup = "TDO Submissions"
      ExportFrontloadChecklistButton = New Buttons.Button With {.Name = "EXPORTFRONTLOADCHECKLISTBUTTON", .Caption = "Frontload Checklist", .Height = 29, .DefaultTabStop = False}
      ExportFrontloadChecklistButton.ControlPermissions.SecurityGroup = "TDO Submissions"
      ' The three Main_ buttons are 23 high, matching the Height given to every text box and combo
      ' box, while toolbar buttons are 29. Height is the only dimension set on any button in this
      ' constructor; no width is given.
      Main_MarkAsReadyToSendToCCHButton = New Buttons.Button With {.Name = "MAIN_MARKASREADYTOSENDTOCCHBUTTON", .IsDataAction = True, .Caption = "Ready To Send To CCH", .Height = 23, .DefaultTabStop = False}
      Main_MarkAsReadyToSendToCCHButton.ControlPermissions.SecurityGroup = "TDO Submissions"
      ' Main_EditClientButton sits between the two Main_ buttons that are flagged IsDataAction but
      ' is not flagged itself, like Files >>, the other ">>"-captioned button created here.
      Main_EditClientButton = New Buttons.Button With {.Name = "MAIN_EDITCLIENTBUTTON", .Caption = ">>", .Height = 23, .DefaultTabStop = False}
      Main_EditClientButton.ControlPermissions.SecurityGroup = "TDO Submissions"
      ' No handler is attached to any button in this constructor; it only creates, sizes, names
      ' and tags them.
      Main_ResetCCHExportStatusButton = New Buttons.Button With {.Name = "MAIN_RESETCCHEXPORTSTATUSBUTTON", .IsDataAction = True, .Caption = "Reset CCH Export", .Height = 23, .DefaultTabStop = False}
      Main_ResetCCHExportStatusButton.ControlPermissions.SecurityGroup = "TDO Submissions"
      ' The Refresh button's Name repeats TAXRETURNCOMPLEXITY twice, the same pattern as
      ' TAXRETURN_WINSCREENGRID_EDITTAXRETURN_CLIENTBUTTON used for the grid's button column. It
      ' keeps the toolbar height of 29, although its Name reads like the 23-high Main_ buttons.
      TaxReturnComplexity_TaxReturnComplexity_RefreshButton = New Buttons.Button With {.Name = "TAXRETURNCOMPLEXITY_TAXRETURNCOMPLEXITY_REFRESHBUTTON", .IsDataAction = True, .Caption = "Refresh", .Height = 29, .DefaultTabStop = False}
      TaxReturnComplexity_TaxReturnComplexity_RefreshButton.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' TaxPayer_Label and Spouse_Label are captions with no editor of their own. Seven spouse
      ' editors created later, SpouseFEIEYearTextBox through SpouseUSDepartureDateTextBox, get no
      ' _Label, and neither do SBFR_YNAnswerNameTextBox or SUSR_YNAnswerNameTextBox. These two
      ' labels are the only Tax Payer and Spouse headings built here.
      TaxPayer_Label = New Labels.Label With {.Caption = "Tax Payer"}
      TaxPayer_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
      Spouse_Label = New Labels.Label With {.Caption = "Spouse"}
      Spouse_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' Dates are typed Date? so an empty editor maps to Nothing instead of a default date. This
      ' format gives a two-digit day, an abbreviated month name, a four-digit year and 24-hour
      ' hours and minutes. AddedDateTime and ConfirmedDateTime use it, while the two
      ' departure-date editors use "dd MMM yyyy" and carry no time. Under standard .NET
      ' formatting, the month abbreviation follows the current culture.
      AddedDateTimeTextBox = New TextBoxes.MaskedDateTimeTextBox(Of Date?) With {.Name = "AddedDateTimeTextBox", .FormatString = "dd MMM yyyy HH:mm", .Height = 23}
      AddedDateTimeTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      ' DesignPermissionType is set to ReadOnly only on display fields. Editors that omit it
      ' include every notes box, Qty box, YNAnswerID combo, status combo, check box and departure
      ' date. Since the security group is identical for every control here, adding or removing
      ' this line is what separates a locked field from an editable one in this constructor.
      AddedDateTimeTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      ' Labels are separate controls from their editors, named by appending _Label to the editor's
      ' field name, and they carry only a Caption and the security group. Captions end in a colon,
      ' and yes/no captions end in "?:". Label and editor are tagged separately, so a new field
      ' needs a SecurityGroup line for each.
      AddedDateTimeTextBox_Label = New Labels.Label With {.Caption = "Added Date Time:"}
      AddedDateTimeTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' All four user display-name boxes (AdminUser, SalesPersonUser, SignerUser and
      ' TaxContactUser) are read-only text, and none has an editable combo counterpart built here.
      AdminUserDisplayNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "AdminUserDisplayNameTextBox", .Height = 23}
      AdminUserDisplayNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      AdminUserDisplayNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      AdminUserDisplayNameTextBox_Label = New Labels.Label With {.Caption = "Admin User Display Name:"}
      AdminUserDisplayNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' All the _YNAnswerName boxes show a yes/no answer as read-only text. The YNAnswerID combo
      ' boxes further down (CapitalGain, FBAR, the six Form ones, RentalProperty and
      ' SelfEmployment) are editable choices. The Name and ID suffixes mark that split between
      ' shown text and a selectable value.
      BFR_YNAnswerNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "BFR_YNAnswerNameTextBox", .Height = 23}
      BFR_YNAnswerNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      BFR_YNAnswerNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      BFR_YNAnswerNameTextBox_Label = New Labels.Label With {.Caption = "BFR?:"}
      BFR_YNAnswerNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' Each of the eight Calc...StatusName boxes is read-only and labelled. Each has a matching
      ' ...StatusID combo, built later, that is editable and gets no label: ChildTaxCredit,
      ' FFEligibilityReview, Filing, ForeignTax, FrontLoadReview, Residence, SpouseForeignTax and
      ' SpouseResidence. A new status field built the same way needs both halves: the labelled
      ' read-only name box and the unlabelled ID combo.
      CalcChildTaxCreditStatusNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "CalcChildTaxCreditStatusNameTextBox", .Height = 23}
      CalcChildTaxCreditStatusNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      CalcChildTaxCreditStatusNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      CalcChildTaxCreditStatusNameTextBox_Label = New Labels.Label With {.Caption = "Calc Child Tax Credit Status Name:"}
      CalcChildTaxCreditStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      CalcFFEligibilityReviewStatusNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "CalcFFEligibilityReviewStatusNameTextBox", .Height = 23}
      CalcFFEligibilityReviewStatusNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      CalcFFEligibilityReviewStatusNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      CalcFFEligibilityReviewStatusNameTextBox_Label = New Labels.Label With {.Caption = "Calc FF Eligibility Review Status Name:"}
      CalcFFEligibilityReviewStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      CalcFilingStatusNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "CalcFilingStatusNameTextBox", .Height = 23}
      CalcFilingStatusNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      CalcFilingStatusNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      CalcFilingStatusNameTextBox_Label = New Labels.Label With {.Caption = "Calc Filing Status Name:"}
      CalcFilingStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      CalcForeignTaxStatusNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "CalcForeignTaxStatusNameTextBox", .Height = 23}
      CalcForeignTaxStatusNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      CalcForeignTaxStatusNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      CalcForeignTaxStatusNameTextBox_Label = New Labels.Label With {.Caption = "Calc Foreign Tax Status Name:"}
      CalcForeignTaxStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      CalcFrontLoadReviewStatusNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "CalcFrontLoadReviewStatusNameTextBox", .Height = 23}
      CalcFrontLoadReviewStatusNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      CalcFrontLoadReviewStatusNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      CalcFrontLoadReviewStatusNameTextBox_Label = New Labels.Label With {.Caption = "Calc Front Load Review Status Name:"}
      CalcFrontLoadReviewStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      CalcResidenceStatusNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "CalcResidenceStatusNameTextBox", .Height = 23}
      CalcResidenceStatusNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      CalcResidenceStatusNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      CalcResidenceStatusNameTextBox_Label = New Labels.Label With {.Caption = "Calc Residence Status Name:"}
      CalcResidenceStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      CalcSpouseForeignTaxStatusNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "CalcSpouseForeignTaxStatusNameTextBox", .Height = 23}
      CalcSpouseForeignTaxStatusNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      CalcSpouseForeignTaxStatusNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      CalcSpouseForeignTaxStatusNameTextBox_Label = New Labels.Label With {.Caption = "Calc Spouse Foreign Tax Status Name:"}
      CalcSpouseForeignTaxStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      CalcSpouseResidenceStatusNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "CalcSpouseResidenceStatusNameTextBox", .Height = 23}
      CalcSpouseResidenceStatusNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      CalcSpouseResidenceStatusNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      CalcSpouseResidenceStatusNameTextBox_Label = New Labels.Label With {.Caption = "Calc Spouse Residence Status Name:"}
      CalcSpouseResidenceStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' Qty boxes are Integer with the format "n0", meaning whole numbers with group separators
      ' and no decimals, so 1234 shows as 1,234 under a culture that groups with commas. There are
      ' ten Qty boxes, and each pairs by prefix with a YNAnswerID combo: CapitalGain, FBAR,
      ' Form3520, Form5471, Form8621, Form8858, Form8865, Form8938, RentalProperty and
      ' SelfEmployment.
      CapitalGainQtyTextBox = New TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "CapitalGainQtyTextBox", .FormatString = "n0", .Height = 23}
      CapitalGainQtyTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      CapitalGainQtyTextBox_Label = New Labels.Label With {.Caption = "Capital Gain Qty:"}
      CapitalGainQtyTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' Combo boxes get only a Name and a Height. No items, data source or selected value is set
      ' here, so each combo is created empty.
      CapitalGainYNAnswerIDComboBox = New ComboBoxes.ComboBox With {.Name = "CapitalGainYNAnswerIDComboBox", .Height = 23}
      CapitalGainYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      CapitalGainYNAnswerIDComboBox_Label = New Labels.Label With {.Caption = "Capital Gain?:"}
      CapitalGainYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' All eight CCH-prefixed editors are read-only: BusinessUnit, ConfigurationSet,
      ' ExportStatus, Office, ResponseText, ReturnGroup, ReturnID and ReturnVersion. None of them
      ' is editable through its own editor as built here.
      CCHBusinessUnitNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "CCHBusinessUnitNameTextBox", .Height = 23}
      CCHBusinessUnitNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      CCHBusinessUnitNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      CCHBusinessUnitNameTextBox_Label = New Labels.Label With {.Caption = "CCH Business Unit Name:"}
      CCHBusinessUnitNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      CCHConfigurationSetNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "CCHConfigurationSetNameTextBox", .Height = 23}
      CCHConfigurationSetNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      CCHConfigurationSetNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      CCHConfigurationSetNameTextBox_Label = New Labels.Label With {.Caption = "CCH Configuration Set Name:"}
      CCHConfigurationSetNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      CCHExportStatusNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "CCHExportStatusNameTextBox", .Height = 23}
      CCHExportStatusNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      CCHExportStatusNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      CCHExportStatusNameTextBox_Label = New Labels.Label With {.Caption = "CCH Export Status Name:"}
      CCHExportStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      CCHOfficeNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "CCHOfficeNameTextBox", .Height = 23}
      CCHOfficeNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      CCHOfficeNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      CCHOfficeNameTextBox_Label = New Labels.Label With {.Caption = "CCH Office Name:"}
      CCHOfficeNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' CCHResponseTextTextBox is the one CCH editor created without a _Label.
      CCHResponseTextTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "CCHResponseTextTextBox", .Height = 23}
      CCHResponseTextTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      CCHResponseTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

      CCHReturnGroupNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "CCHReturnGroupNameTextBox", .Height = 23}
      CCHReturnGroupNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      CCHReturnGroupNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      CCHReturnGroupNameTextBox_Label = New Labels.Label With {.Caption = "CCH Return Group Name:"}
      CCHReturnGroupNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' The caption drops the trailing ID from the field name ("CCH Return:"), as "Project Type:"
      ' and "FTC Payment Type:" do for their ID combos, while yes/no captions keep a "?" before
      ' the colon.
      CCHReturnIDTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "CCHReturnIDTextBox", .Height = 23}
      CCHReturnIDTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      CCHReturnIDTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      CCHReturnIDTextBox_Label = New Labels.Label With {.Caption = "CCH Return:"}
      CCHReturnIDTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' CCHReturnVersionTextBox is the only numeric box that is both "n0"-formatted and read-only.
      ' TaxYearTextBox is also read-only but uses "0".
      CCHReturnVersionTextBox = New TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "CCHReturnVersionTextBox", .FormatString = "n0", .Height = 23}
      CCHReturnVersionTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      CCHReturnVersionTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      CCHReturnVersionTextBox_Label = New Labels.Label With {.Caption = "CCH Return Version:"}
      CCHReturnVersionTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' The seven notes boxes (ChildTaxCredit, Filing, ForeignTax, MissingInfo, OtherParticulars,
      ' Residence and TaxReturn) are NonMaskedTextBoxes at the standard height of 23, and all are
      ' editable. No multiline setting or length limit is applied to them in this constructor.
      ChildTaxCreditNotesTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "ChildTaxCreditNotesTextBox", .Height = 23}
      ChildTaxCreditNotesTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      ChildTaxCreditNotesTextBox_Label = New Labels.Label With {.Caption = "Child Tax Credit Notes:"}
      ChildTaxCreditNotesTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      ChildTaxCreditStatusIDComboBox = New ComboBoxes.ComboBox With {.Name = "ChildTaxCreditStatusIDComboBox", .Height = 23}
      ChildTaxCreditStatusIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' ClientFullName, CompositeMaritalStatusText, CountryName, NationalityFullName, OfficeName
      ' and ProjectComplexityName are read-only text boxes built the same way. Each shows a name
      ' or text value, and none has an editable counterpart built here.
      ClientFullNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "ClientFullNameTextBox", .Height = 23}
      ClientFullNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      ClientFullNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      ClientFullNameTextBox_Label = New Labels.Label With {.Caption = "Client Full Name:"}
      ClientFullNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      CompositeMaritalStatusTextTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "CompositeMaritalStatusTextTextBox", .Height = 23}
      CompositeMaritalStatusTextTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      CompositeMaritalStatusTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      CompositeMaritalStatusTextTextBox_Label = New Labels.Label With {.Caption = "Composite Marital Status Text:"}
      CompositeMaritalStatusTextTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      ConfirmedDateTimeTextBox = New TextBoxes.MaskedDateTimeTextBox(Of Date?) With {.Name = "ConfirmedDateTimeTextBox", .FormatString = "dd MMM yyyy HH:mm", .Height = 23}
      ConfirmedDateTimeTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      ConfirmedDateTimeTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      ConfirmedDateTimeTextBox_Label = New Labels.Label With {.Caption = "Confirmed Date Time:"}
      ConfirmedDateTimeTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      CountryNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "CountryNameTextBox", .Height = 23}
      CountryNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      CountryNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      CountryNameTextBox_Label = New Labels.Label With {.Caption = "Country Name:"}
      CountryNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      FBARQtyTextBox = New TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "FBARQtyTextBox", .FormatString = "n0", .Height = 23}
      FBARQtyTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      FBARQtyTextBox_Label = New Labels.Label With {.Caption = "FBAR Qty:"}
      FBARQtyTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      FBARYNAnswerIDComboBox = New ComboBoxes.ComboBox With {.Name = "FBARYNAnswerIDComboBox", .Height = 23}
      FBARYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      FBARYNAnswerIDComboBox_Label = New Labels.Label With {.Caption = "FBAR?:"}
      FBARYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' Year fields use "0" rather than "n0", so a four-digit value such as 1234 shows as 1234,
      ' not 1,234. SpouseFEIEYearTextBox and TaxYearTextBox use the same format.
      FEIEYear1TextBox = New TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "FEIEYear1TextBox", .FormatString = "0", .Height = 23}
      FEIEYear1TextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      FEIEYear1TextBox_Label = New Labels.Label With {.Caption = "FEIE Year1:"}
      FEIEYear1TextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      FFEligibilityReviewStatusIDComboBox = New ComboBoxes.ComboBox With {.Name = "FFEligibilityReviewStatusIDComboBox", .Height = 23}
      FFEligibilityReviewStatusIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"

      FilingNotesTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "FilingNotesTextBox", .Height = 23}
      FilingNotesTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      FilingNotesTextBox_Label = New Labels.Label With {.Caption = "Filing Notes:"}
      FilingNotesTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      FilingStatusIDComboBox = New ComboBoxes.ComboBox With {.Name = "FilingStatusIDComboBox", .Height = 23}
      FilingStatusIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"

      ForeignTaxNotesTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "ForeignTaxNotesTextBox", .Height = 23}
      ForeignTaxNotesTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      ForeignTaxNotesTextBox_Label = New Labels.Label With {.Caption = "Foreign Tax Notes:"}
      ForeignTaxNotesTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      ForeignTaxStatusIDComboBox = New ComboBoxes.ComboBox With {.Name = "ForeignTaxStatusIDComboBox", .Height = 23}
      ForeignTaxStatusIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' Form3520 through Form8938 each get a yes/no combo and a quantity box under the same
      ' prefix. Their captions reuse the prefix as written, giving "Form3520 Qty:" and
      ' "Form3520?:" with no space between the word and the number.
      Form3520QtyTextBox = New TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "Form3520QtyTextBox", .FormatString = "n0", .Height = 23}
      Form3520QtyTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      Form3520QtyTextBox_Label = New Labels.Label With {.Caption = "Form3520 Qty:"}
      Form3520QtyTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      Form3520YNAnswerIDComboBox = New ComboBoxes.ComboBox With {.Name = "Form3520YNAnswerIDComboBox", .Height = 23}
      Form3520YNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      Form3520YNAnswerIDComboBox_Label = New Labels.Label With {.Caption = "Form3520?:"}
      Form3520YNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      Form5471QtyTextBox = New TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "Form5471QtyTextBox", .FormatString = "n0", .Height = 23}
      Form5471QtyTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      Form5471QtyTextBox_Label = New Labels.Label With {.Caption = "Form5471 Qty:"}
      Form5471QtyTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      Form5471YNAnswerIDComboBox = New ComboBoxes.ComboBox With {.Name = "Form5471YNAnswerIDComboBox", .Height = 23}
      Form5471YNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      Form5471YNAnswerIDComboBox_Label = New Labels.Label With {.Caption = "Form5471?:"}
      Form5471YNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      Form8621QtyTextBox = New TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "Form8621QtyTextBox", .FormatString = "n0", .Height = 23}
      Form8621QtyTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      Form8621QtyTextBox_Label = New Labels.Label With {.Caption = "Form8621 Qty:"}
      Form8621QtyTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      Form8621YNAnswerIDComboBox = New ComboBoxes.ComboBox With {.Name = "Form8621YNAnswerIDComboBox", .Height = 23}
      Form8621YNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      Form8621YNAnswerIDComboBox_Label = New Labels.Label With {.Caption = "Form8621?:"}
      Form8621YNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      Form8858QtyTextBox = New TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "Form8858QtyTextBox", .FormatString = "n0", .Height = 23}
      Form8858QtyTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      Form8858QtyTextBox_Label = New Labels.Label With {.Caption = "Form8858 Qty:"}
      Form8858QtyTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      Form8858YNAnswerIDComboBox = New ComboBoxes.ComboBox With {.Name = "Form8858YNAnswerIDComboBox", .Height = 23}
      Form8858YNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      Form8858YNAnswerIDComboBox_Label = New Labels.Label With {.Caption = "Form8858?:"}
      Form8858YNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      Form8865QtyTextBox = New TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "Form8865QtyTextBox", .FormatString = "n0", .Height = 23}
      Form8865QtyTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      Form8865QtyTextBox_Label = New Labels.Label With {.Caption = "Form8865 Qty:"}
      Form8865QtyTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      Form8865YNAnswerIDComboBox = New ComboBoxes.ComboBox With {.Name = "Form8865YNAnswerIDComboBox", .Height = 23}
      Form8865YNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      Form8865YNAnswerIDComboBox_Label = New Labels.Label With {.Caption = "Form8865?:"}
      Form8865YNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      Form8938QtyTextBox = New TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "Form8938QtyTextBox", .FormatString = "n0", .Height = 23}
      Form8938QtyTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      Form8938QtyTextBox_Label = New Labels.Label With {.Caption = "Form8938 Qty:"}
      Form8938QtyTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      Form8938YNAnswerIDComboBox = New ComboBoxes.ComboBox With {.Name = "Form8938YNAnswerIDComboBox", .Height = 23}
      Form8938YNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      Form8938YNAnswerIDComboBox_Label = New Labels.Label With {.Caption = "Form8938?:"}
      Form8938YNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      FrontLoaderUIDComboBox = New ComboBoxes.ComboBox With {.Name = "FrontLoaderUIDComboBox", .Height = 23}
      FrontLoaderUIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      FrontLoaderUIDComboBox_Label = New Labels.Label With {.Caption = "Front Loader U:"}
      FrontLoaderUIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      FrontLoadReviewStatusIDComboBox = New ComboBoxes.ComboBox With {.Name = "FrontLoadReviewStatusIDComboBox", .Height = 23}
      FrontLoadReviewStatusIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"

      FTCPaymentTypeIDComboBox = New ComboBoxes.ComboBox With {.Name = "FTCPaymentTypeIDComboBox", .Height = 23}
      FTCPaymentTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      FTCPaymentTypeIDComboBox_Label = New Labels.Label With {.Caption = "FTC Payment Type:"}
      FTCPaymentTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      GreenCard_YNAnswerNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "GreenCard_YNAnswerNameTextBox", .Height = 23}
      GreenCard_YNAnswerNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      GreenCard_YNAnswerNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      GreenCard_YNAnswerNameTextBox_Label = New Labels.Label With {.Caption = "Green Card?:"}
      GreenCard_YNAnswerNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      HasChildTaxCreditQualifyingDependent_YNAnswerNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "HasChildTaxCreditQualifyingDependent_YNAnswerNameTextBox", .Height = 23}
      HasChildTaxCreditQualifyingDependent_YNAnswerNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      HasChildTaxCreditQualifyingDependent_YNAnswerNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      HasChildTaxCreditQualifyingDependent_YNAnswerNameTextBox_Label = New Labels.Label With {.Caption = "Has Child Tax Credit Qualifying Dependent?:"}
      HasChildTaxCreditQualifyingDependent_YNAnswerNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      HasHeadOfHouseholdQualifyingDependent_YNAnswerNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "HasHeadOfHouseholdQualifyingDependent_YNAnswerNameTextBox", .Height = 23}
      HasHeadOfHouseholdQualifyingDependent_YNAnswerNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      HasHeadOfHouseholdQualifyingDependent_YNAnswerNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      HasHeadOfHouseholdQualifyingDependent_YNAnswerNameTextBox_Label = New Labels.Label With {.Caption = "Has Head Of Household Qualifying Dependent?:"}
      HasHeadOfHouseholdQualifyingDependent_YNAnswerNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      InclSpouse_YNAnswerNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "InclSpouse_YNAnswerNameTextBox", .Height = 23}
      InclSpouse_YNAnswerNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      InclSpouse_YNAnswerNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      InclSpouse_YNAnswerNameTextBox_Label = New Labels.Label With {.Caption = "Incl Spouse?:"}
      InclSpouse_YNAnswerNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      IRSConsent2_YNAnswerNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "IRSConsent2_YNAnswerNameTextBox", .Height = 23}
      IRSConsent2_YNAnswerNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      IRSConsent2_YNAnswerNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      IRSConsent2_YNAnswerNameTextBox_Label = New Labels.Label With {.Caption = "IRS Consent2?:"}
      IRSConsent2_YNAnswerNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' The two check boxes are the only field editors created without a Height, and both are
      ' editable.
      IsStreamlineProcessCheckBox = New CheckBoxes.CheckBox With {.Name = "IsStreamlineProcessCheckBox"}
      IsStreamlineProcessCheckBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      IsStreamlineProcessCheckBox_Label = New Labels.Label With {.Caption = "Is Streamline Process:"}
      IsStreamlineProcessCheckBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      IsTreatyResourcingCheckBox = New CheckBoxes.CheckBox With {.Name = "IsTreatyResourcingCheckBox"}
      IsTreatyResourcingCheckBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      IsTreatyResourcingCheckBox_Label = New Labels.Label With {.Caption = "Is Treaty Resourcing:"}
      IsTreatyResourcingCheckBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      MissingInfoNotesTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "MissingInfoNotesTextBox", .Height = 23}
      MissingInfoNotesTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      MissingInfoNotesTextBox_Label = New Labels.Label With {.Caption = "Missing Info Notes:"}
      MissingInfoNotesTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      NationalityFullNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "NationalityFullNameTextBox", .Height = 23}
      NationalityFullNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      NationalityFullNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      NationalityFullNameTextBox_Label = New Labels.Label With {.Caption = "Nationality Full Name:"}
      NationalityFullNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      NationalityIsBFRApproved_YNAnswerNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "NationalityIsBFRApproved_YNAnswerNameTextBox", .Height = 23}
      NationalityIsBFRApproved_YNAnswerNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      NationalityIsBFRApproved_YNAnswerNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      NationalityIsBFRApproved_YNAnswerNameTextBox_Label = New Labels.Label With {.Caption = "Nationality Is BFR Approved?:"}
      NationalityIsBFRApproved_YNAnswerNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' NonUSDaysFullTextTextBox and SpouseNonUSDaysFullTextTextBox are read-only
      ' NonMaskedTextBoxes, not numeric editors, so no number format applies to them.
      NonUSDaysFullTextTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "NonUSDaysFullTextTextBox", .Height = 23}
      NonUSDaysFullTextTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      NonUSDaysFullTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      NonUSDaysFullTextTextBox_Label = New Labels.Label With {.Caption = "Non US Days Full Text:"}
      NonUSDaysFullTextTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      NonUSEmployment_YNAnswerNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "NonUSEmployment_YNAnswerNameTextBox", .Height = 23}
      NonUSEmployment_YNAnswerNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      NonUSEmployment_YNAnswerNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      NonUSEmployment_YNAnswerNameTextBox_Label = New Labels.Label With {.Caption = "Non US Employment?:"}
      NonUSEmployment_YNAnswerNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      NonUSSelfEmployment_YNAnswerNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "NonUSSelfEmployment_YNAnswerNameTextBox", .Height = 23}
      NonUSSelfEmployment_YNAnswerNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      NonUSSelfEmployment_YNAnswerNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      NonUSSelfEmployment_YNAnswerNameTextBox_Label = New Labels.Label With {.Caption = "Non US Self Employment?:"}
      NonUSSelfEmployment_YNAnswerNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' The Decimal type with the format "n2" gives two fixed decimals and group separators, so
      ' 1234.5 shows as 1,234.50 under a comma-grouping culture. This is one of the two Decimal
      ' editors built here.
      NonUSUSDTaxAmtTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "NonUSUSDTaxAmtTextBox", .FormatString = "n2", .Height = 23}
      NonUSUSDTaxAmtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      NonUSUSDTaxAmtTextBox_Label = New Labels.Label With {.Caption = "Non USUSD Tax Amt:"}
      NonUSUSDTaxAmtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      OfficeNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "OfficeNameTextBox", .Height = 23}
      OfficeNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      OfficeNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      OfficeNameTextBox_Label = New Labels.Label With {.Caption = "Office Name:"}
      OfficeNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      OtherParticularsNotesTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "OtherParticularsNotesTextBox", .Height = 23}
      OtherParticularsNotesTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      OtherParticularsNotesTextBox_Label = New Labels.Label With {.Caption = "Other Particulars Notes:"}
      OtherParticularsNotesTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      ProjectComplexityNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "ProjectComplexityNameTextBox", .Height = 23}
      ProjectComplexityNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      ProjectComplexityNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      ProjectComplexityNameTextBox_Label = New Labels.Label With {.Caption = "Project Complexity Name:"}
      ProjectComplexityNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      ProjectTypeIDComboBox = New ComboBoxes.ComboBox With {.Name = "ProjectTypeIDComboBox", .Height = 23}
      ProjectTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      ProjectTypeIDComboBox_Label = New Labels.Label With {.Caption = "Project Type:"}
      ProjectTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      RentalPropertyQtyTextBox = New TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "RentalPropertyQtyTextBox", .FormatString = "n0", .Height = 23}
      RentalPropertyQtyTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      RentalPropertyQtyTextBox_Label = New Labels.Label With {.Caption = "Rental Property Qty:"}
      RentalPropertyQtyTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      RentalPropertyYNAnswerIDComboBox = New ComboBoxes.ComboBox With {.Name = "RentalPropertyYNAnswerIDComboBox", .Height = 23}
      RentalPropertyYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      RentalPropertyYNAnswerIDComboBox_Label = New Labels.Label With {.Caption = "Rental Property?:"}
      RentalPropertyYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      ResidenceNotesTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "ResidenceNotesTextBox", .Height = 23}
      ResidenceNotesTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      ResidenceNotesTextBox_Label = New Labels.Label With {.Caption = "Residence Notes:"}
      ResidenceNotesTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      ResidenceStatusIDComboBox = New ComboBoxes.ComboBox With {.Name = "ResidenceStatusIDComboBox", .Height = 23}
      ResidenceStatusIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"

      SalesPersonUserDisplayNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "SalesPersonUserDisplayNameTextBox", .Height = 23}
      SalesPersonUserDisplayNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      SalesPersonUserDisplayNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      SalesPersonUserDisplayNameTextBox_Label = New Labels.Label With {.Caption = "Sales Person User Display Name:"}
      SalesPersonUserDisplayNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      SBFR_YNAnswerNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "SBFR_YNAnswerNameTextBox", .Height = 23}
      SBFR_YNAnswerNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      SBFR_YNAnswerNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

      SelfEmploymentQtyTextBox = New TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "SelfEmploymentQtyTextBox", .FormatString = "n0", .Height = 23}
      SelfEmploymentQtyTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      SelfEmploymentQtyTextBox_Label = New Labels.Label With {.Caption = "Self Employment Qty:"}
      SelfEmploymentQtyTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      SelfEmploymentYNAnswerIDComboBox = New ComboBoxes.ComboBox With {.Name = "SelfEmploymentYNAnswerIDComboBox", .Height = 23}
      SelfEmploymentYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      SelfEmploymentYNAnswerIDComboBox_Label = New Labels.Label With {.Caption = "Self Employment?:"}
      SelfEmploymentYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      SentToCCHTextTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "SentToCCHTextTextBox", .Height = 23}
      SentToCCHTextTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      SentToCCHTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      SentToCCHTextTextBox_Label = New Labels.Label With {.Caption = "Sent To CCH Text:"}
      SentToCCHTextTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      SignerUserDisplayNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "SignerUserDisplayNameTextBox", .Height = 23}
      SignerUserDisplayNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      SignerUserDisplayNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      SignerUserDisplayNameTextBox_Label = New Labels.Label With {.Caption = "Signer User Display Name:"}
      SignerUserDisplayNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      SpouseAmericanOrGreenCard_YNAnswerNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "SpouseAmericanOrGreenCard_YNAnswerNameTextBox", .Height = 23}
      SpouseAmericanOrGreenCard_YNAnswerNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      SpouseAmericanOrGreenCard_YNAnswerNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      SpouseAmericanOrGreenCard_YNAnswerNameTextBox_Label = New Labels.Label With {.Caption = "Spouse American Or Green Card?:"}
      SpouseAmericanOrGreenCard_YNAnswerNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' SpouseFEIEYearTextBox uses the same year format, "0", as FEIEYear1TextBox. It has no
      ' numeric suffix in its name and no label.
      SpouseFEIEYearTextBox = New TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "SpouseFEIEYearTextBox", .FormatString = "0", .Height = 23}
      SpouseFEIEYearTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"

      SpouseForeignTaxStatusIDComboBox = New ComboBoxes.ComboBox With {.Name = "SpouseForeignTaxStatusIDComboBox", .Height = 23}
      SpouseForeignTaxStatusIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"

      SpouseNationalityIsBFRApproved_YNAnswerNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "SpouseNationalityIsBFRApproved_YNAnswerNameTextBox", .Height = 23}
      SpouseNationalityIsBFRApproved_YNAnswerNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      SpouseNationalityIsBFRApproved_YNAnswerNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

      SpouseNonUSDaysFullTextTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "SpouseNonUSDaysFullTextTextBox", .Height = 23}
      SpouseNonUSDaysFullTextTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      SpouseNonUSDaysFullTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

      ' SpouseNonUSUSDTaxAmtTextBox shares the Decimal type and "n2" format with
      ' NonUSUSDTaxAmtTextBox, so both show two decimals, and it is editable like its counterpart.
      SpouseNonUSUSDTaxAmtTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "SpouseNonUSUSDTaxAmtTextBox", .FormatString = "n2", .Height = 23}
      SpouseNonUSUSDTaxAmtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"

      SpouseResidenceStatusIDComboBox = New ComboBoxes.ComboBox With {.Name = "SpouseResidenceStatusIDComboBox", .Height = 23}
      SpouseResidenceStatusIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' Both departure-date editors use "dd MMM yyyy", which drops the time the two timestamp
      ' editors show.
      SpouseUSDepartureDateTextBox = New TextBoxes.MaskedDateTimeTextBox(Of Date?) With {.Name = "SpouseUSDepartureDateTextBox", .FormatString = "dd MMM yyyy", .Height = 23}
      SpouseUSDepartureDateTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"

      SUSR_YNAnswerNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "SUSR_YNAnswerNameTextBox", .Height = 23}
      SUSR_YNAnswerNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      SUSR_YNAnswerNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

      TaxContactUserDisplayNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "TaxContactUserDisplayNameTextBox", .Height = 23}
      TaxContactUserDisplayNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      TaxContactUserDisplayNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      TaxContactUserDisplayNameTextBox_Label = New Labels.Label With {.Caption = "Tax Contact User Display Name:"}
      TaxContactUserDisplayNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' This is the one combo named as a filter. It shares the QuestionID name with a hidden Text
      ' column of TaxReturn_WinScreenGrid, and, like the other combos, it is created empty.
      TaxReturn_WinScreen_QuestionIDFilterComboBox = New ComboBoxes.ComboBox With {.Name = "TaxReturn_WinScreen_QuestionIDFilterComboBox", .Height = 23}
      TaxReturn_WinScreen_QuestionIDFilterComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      TaxReturn_WinScreen_QuestionIDFilterComboBox_Label = New Labels.Label With {.Caption = "Tax Return Win Screen Question ID Filter:"}
      TaxReturn_WinScreen_QuestionIDFilterComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      TaxReturnNotesTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "TaxReturnNotesTextBox", .Height = 23}
      TaxReturnNotesTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      TaxReturnNotesTextBox_Label = New Labels.Label With {.Caption = "Tax Return Notes:"}
      TaxReturnNotesTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      TaxReturnStatusNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "TaxReturnStatusNameTextBox", .Height = 23}
      TaxReturnStatusNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      TaxReturnStatusNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      TaxReturnStatusNameTextBox_Label = New Labels.Label With {.Caption = "Tax Return Status Name:"}
      TaxReturnStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      TaxReturnTypeFullNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "TaxReturnTypeFullNameTextBox", .Height = 23}
      TaxReturnTypeFullNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      TaxReturnTypeFullNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      TaxReturnTypeFullNameTextBox_Label = New Labels.Label With {.Caption = "Tax Return Type Full Name:"}
      TaxReturnTypeFullNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' The tax year is read-only and formatted with "0", so its four digits show without a group
      ' separator.
      TaxYearTextBox = New TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "TaxYearTextBox", .FormatString = "0", .Height = 23}
      TaxYearTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      TaxYearTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      TaxYearTextBox_Label = New Labels.Label With {.Caption = "Tax Year:"}
      TaxYearTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' USDepartureDate1TextBox and SpouseUSDepartureDateTextBox are the only editable date
      ' editors. AddedDateTime and ConfirmedDateTime are read-only.
      USDepartureDate1TextBox = New TextBoxes.MaskedDateTimeTextBox(Of Date?) With {.Name = "USDepartureDate1TextBox", .FormatString = "dd MMM yyyy", .Height = 23}
      USDepartureDate1TextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      USDepartureDate1TextBox_Label = New Labels.Label With {.Caption = "US Departure Date1:"}
      USDepartureDate1TextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' The US and Non US employment, self-employment and retirement answers are read-only yes/no
      ' text like the other _YNAnswerName boxes.
      USEmployment_YNAnswerNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "USEmployment_YNAnswerNameTextBox", .Height = 23}
      USEmployment_YNAnswerNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      USEmployment_YNAnswerNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      USEmployment_YNAnswerNameTextBox_Label = New Labels.Label With {.Caption = "US Employment?:"}
      USEmployment_YNAnswerNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      USR_YNAnswerNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "USR_YNAnswerNameTextBox", .Height = 23}
      USR_YNAnswerNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      USR_YNAnswerNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      USR_YNAnswerNameTextBox_Label = New Labels.Label With {.Caption = "USR?:"}
      USR_YNAnswerNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      USRetirement_YNAnswerNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "USRetirement_YNAnswerNameTextBox", .Height = 23}
      USRetirement_YNAnswerNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      USRetirement_YNAnswerNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      USRetirement_YNAnswerNameTextBox_Label = New Labels.Label With {.Caption = "US Retirement?:"}
      USRetirement_YNAnswerNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      USSelfEmployment_YNAnswerNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "USSelfEmployment_YNAnswerNameTextBox", .Height = 23}
      USSelfEmployment_YNAnswerNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      USSelfEmployment_YNAnswerNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      USSelfEmployment_YNAnswerNameTextBox_Label = New Labels.Label With {.Caption = "US Self Employment?:"}
      USSelfEmployment_YNAnswerNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' TaxReturnComplexityGrid (TaxReturnComplexity)
      TaxReturnComplexityGrid_Columns.COLUMN_ISVALID = New Grids.GridColumn("COLUMN_ISVALID", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The six COLUMN_ system columns are typed System, hidden, and have no caption. They pass
      ' Nothing in the fourteenth argument, where field columns pass "TDO Submissions". Their
      ' names are literal strings rather than silo field constants.
      TaxReturnComplexityGrid_Columns.COLUMN_HASCHANGED = New Grids.GridColumn("COLUMN_HASCHANGED", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturnComplexityGrid_Columns.COLUMN_ISDELETED = New Grids.GridColumn("COLUMN_ISDELETED", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturnComplexityGrid_Columns.COLUMN_ERRORFLAG = New Grids.GridColumn("COLUMN_ERRORFLAG", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' COLUMN_ERRORBUTTON is the only system column given a width, 21, and a pinned position,
      ' Left. PermissionType.Hidden is still passed for it, as for the other five.
      TaxReturnComplexityGrid_Columns.COLUMN_ERRORBUTTON = New Grids.GridColumn("COLUMN_ERRORBUTTON", Grids.ColumnType.System, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturnComplexityGrid_Columns.COLUMN_ERRORTEXT = New Grids.GridColumn("COLUMN_ERRORTEXT", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The ID columns are Text and hidden, so each row carries its keys without showing them.
      ' From here on, column names come from the TaxReturnComplexity Fields constants.
      TaxReturnComplexityGrid_Columns.TaxReturnComplexityID = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturnComplexity.Fields.TAXRETURNCOMPLEXITYID, Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturnComplexityGrid_Columns.TaxReturnID = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturnComplexity.Fields.TAXRETURNID, Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The four visible complexity columns are 200, 80, 150 and 150 wide, 580 in all. The first
      ' three are ReadOnly in both type and permission.
      TaxReturnComplexityGrid_Columns.ProjectComplexityTypeName = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturnComplexity.Fields.PROJECTCOMPLEXITYTYPENAME, Grids.ColumnType.ReadOnly, "Complexity Type", 200, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturnComplexityGrid_Columns.ComplexityValue = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturnComplexity.Fields.COMPLEXITYVALUE, Grids.ColumnType.ReadOnly, "Value", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The calculated complexity is shown as a read-only name, while the next column holds the
      ' override. The two sit side by side as separate fields.
      TaxReturnComplexityGrid_Columns.CalcProjectComplexityName = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturnComplexity.Fields.CALCPROJECTCOMPLEXITYNAME, Grids.ColumnType.ReadOnly, "Calculated Complexity", 150, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' OverrideProjectComplexityID is the only Combo column in either grid and the only ReadWrite
      ' data column in this one. It also passes ProjectComplexity's ID and name field constants in
      ' the twenty-first and twenty-second arguments, where every other column passes Nothing.
      TaxReturnComplexityGrid_Columns.OverrideProjectComplexityID = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturnComplexity.Fields.OVERRIDEPROJECTCOMPLEXITYID, Grids.ColumnType.Combo, "Override Complexity", 150, PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, TELRAREL.Common.DAL.Silos.ProjectComplexity.Fields.PROJECTCOMPLEXITYID, TELRAREL.Common.DAL.Silos.ProjectComplexity.Fields.PROJECTCOMPLEXITYNAME, Nothing, Nothing, Nothing, Nothing)
      ' The grid receives its column container as a Type, not a list, and is built only after
      ' every column on that container has been assigned above. The key is an upper-case string
      ' literal, while the columns take their names from Fields constants, so a rename of the key
      ' field has to be made in this literal separately. Grid permission is ReadOnly, followed by
      ' six False flags and then the security group.
      TaxReturnComplexityGrid = New Grids.Grid("TaxReturnComplexityGrid", GetType(TaxReturnComplexityGrid_Columns), "TAXRETURNCOMPLEXITYID", PermissionType.ReadOnly, False, False, False, False, False, False,
        "TDO Submissions", False, Nothing, Nothing, Nothing, False, False)

      ' TaxReturn_WinScreenGrid (TaxReturn_WinScreenList): one row per section of the return; the Is<Section> flags say which editor the row opens.
      TaxReturn_WinScreenGrid_Columns.COLUMN_ISVALID = New Grids.GridColumn("COLUMN_ISVALID", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' These six system columns repeat the complexity grid's system columns argument for
      ' argument. The two lists have to be edited together to stay identical.
      TaxReturn_WinScreenGrid_Columns.COLUMN_HASCHANGED = New Grids.GridColumn("COLUMN_HASCHANGED", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.COLUMN_ISDELETED = New Grids.GridColumn("COLUMN_ISDELETED", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.COLUMN_ERRORFLAG = New Grids.GridColumn("COLUMN_ERRORFLAG", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.COLUMN_ERRORBUTTON = New Grids.GridColumn("COLUMN_ERRORBUTTON", Grids.ColumnType.System, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.COLUMN_ERRORTEXT = New Grids.GridColumn("COLUMN_ERRORTEXT", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' From here to IsVirtualCurrency there are 83 Is flag columns. Each is a CheckBox column
      ' that is hidden, has no caption or width, and is tagged with the security group, so the
      ' flags ride along on every row without being displayed. They appear in alphabetical order
      ' of name, which shows where a new flag fits.
      TaxReturn_WinScreenGrid_Columns.IsAdvanceChildTaxCredit = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISADVANCECHILDTAXCREDIT, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsAlimonyPaid = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISALIMONYPAID, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsAlimonyReceived = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISALIMONYRECEIVED, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsBankAccount = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISBANKACCOUNT, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsBFR = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISBFR, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsCapitalGainProperty = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISCAPITALGAINPROPERTY, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsCapitalGainPropertyImprovement = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISCAPITALGAINPROPERTYIMPROVEMENT, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsCapitalGainPropertyRentalPeriod = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISCAPITALGAINPROPERTYRENTALPERIOD, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsClient = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISCLIENT, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsCorrespondenceAddress = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISCORRESPONDENCEADDRESS, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsDateLeftUS = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISDATELEFTUS, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsDependent = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISDEPENDENT, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsDependentExpense = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISDEPENDENTEXPENSE, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsEducationExpense = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISEDUCATIONEXPENSE, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsExpenses = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISEXPENSES, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsFATCAAsset = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISFATCAASSET, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsFBAR = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISFBAR, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsFBARAsset = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISFBARASSET, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsFEIE = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISFEIE, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsFEIEExpense = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISFEIEEXPENSE, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsGift = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISGIFT, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsHealth = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISHEALTH, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsHomeHistory = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISHOMEHISTORY, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsHousehold = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISHOUSEHOLD, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsHSAContribution = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISHSACONTRIBUTION, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsHSADistribution = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISHSADISTRIBUTION, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsIPPIN = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISIPPIN, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsIRAAccount = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISIRAACCOUNT, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsIRSConsent1 = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISIRSCONSENT1, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsIRSConsent2 = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISIRSCONSENT2, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsIRSStimulusPayment = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISIRSSTIMULUSPAYMENT, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsISA = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISISA, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsLastTaxFileYear = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISLASTTAXFILEYEAR, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsLifeInsurance = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISLIFEINSURANCE, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsMaritalStatus = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISMARITALSTATUS, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsNationality = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISNATIONALITY, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Many flags come in Non US and US pairs, for example IsNonUSDividend and IsUSDividend, or
      ' IsNonUSSelfEmploymentVehicle and IsUSSelfEmploymentVehicle. Each side is its own column
      ' bound to its own field.
      TaxReturn_WinScreenGrid_Columns.IsNonUSCapitalGainNonProperty = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISNONUSCAPITALGAINNONPROPERTY, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsNonUSCompany = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISNONUSCOMPANY, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsNonUSDividend = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISNONUSDIVIDEND, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsNonUSEmployerPension = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISNONUSEMPLOYERPENSION, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsNonUSEmployment = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISNONUSEMPLOYMENT, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsNonUSEmploymentIncome = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISNONUSEMPLOYMENTINCOME, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsNonUSEmploymentStockOption = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISNONUSEMPLOYMENTSTOCKOPTION, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsNonUSFund = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISNONUSFUND, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsNonUSInterest = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISNONUSINTEREST, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsNonUSPartnership = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISNONUSPARTNERSHIP, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsNonUSPrivatePension = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISNONUSPRIVATEPENSION, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsNonUSSelfEmployment = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISNONUSSELFEMPLOYMENT, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsNonUSSelfEmploymentExpense = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISNONUSSELFEMPLOYMENTEXPENSE, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsNonUSSelfEmploymentVehicle = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISNONUSSELFEMPLOYMENTVEHICLE, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsNonUSTaxPaid = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISNONUSTAXPAID, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsNonUSTrust = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISNONUSTRUST, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsNonUSUnemploymentBenefit = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISNONUSUNEMPLOYMENTBENEFIT, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsOtherInfo = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISOTHERINFO, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsPFIC = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISPFIC, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsPFICSale = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISPFICSALE, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsPropertyExpense = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISPROPERTYEXPENSE, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsPropertyImprovement = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISPROPERTYIMPROVEMENT, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsPropertyIncome = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISPROPERTYINCOME, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsQualifiedHealthPlan = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISQUALIFIEDHEALTHPLAN, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsResidentialAddress = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISRESIDENTIALADDRESS, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsSIPP = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISSIPP, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsStart = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISSTART, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsStateFiling = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISSTATEFILING, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsStateFilingIdentity = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISSTATEFILINGIDENTITY, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsTermsConsent = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISTERMSCONSENT, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsUSCapitalGainNonProperty = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISUSCAPITALGAINNONPROPERTY, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsUSCharityContribution = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISUSCHARITYCONTRIBUTION, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsUSDividend = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISUSDIVIDEND, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsUSEmploymentIncome = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISUSEMPLOYMENTINCOME, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsUSGovtPayment = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISUSGOVTPAYMENT, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsUSInterest = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISUSINTEREST, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsUSPartnership = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISUSPARTNERSHIP, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsUSProperty = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISUSPROPERTY, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsUSRetirement = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISUSRETIREMENT, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsUSSelfEmployment = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISUSSELFEMPLOYMENT, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsUSSelfEmploymentExpense = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISUSSELFEMPLOYMENTEXPENSE, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsUSSelfEmploymentVehicle = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISUSSELFEMPLOYMENTVEHICLE, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsUSStudentLoan = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISUSSTUDENTLOAN, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsUSTaxPaid = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISUSTAXPAID, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsUSTravel = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISUSTRAVEL, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsUSUnemploymentBenefit = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISUSUNEMPLOYMENTBENEFIT, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.IsVirtualCurrency = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISVIRTUALCURRENCY, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' QuestionID, TaxReturnID, TrafficLightID and WinScreenID are hidden Text columns.
      ' WinScreenID is also the field behind this grid's key, which is passed as the literal
      ' "WINSCREENID" when the grid is created.
      TaxReturn_WinScreenGrid_Columns.QuestionID = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.QUESTIONID, Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.TaxReturnID = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.TAXRETURNID, Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.TrafficLightID = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.TRAFFICLIGHTID, Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.WinScreenID = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.WINSCREENID, Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The visible columns are Question 350, Section 250, Status 120, Flagged 60 and the button
      ' 29 wide, 809 in all. Only the button column is pinned.
      TaxReturn_WinScreenGrid_Columns.QuestionText = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.QUESTIONTEXT, Grids.ColumnType.ReadOnly, "Question", 350, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.Caption = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.CAPTION, Grids.ColumnType.ReadOnly, "Section", 250, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      TaxReturn_WinScreenGrid_Columns.QuestionStatusName = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.QUESTIONSTATUSNAME, Grids.ColumnType.ReadOnly, "Status", 120, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' IsFlagged is the only CheckBox column in this grid that is shown, and the only column in
      ' either grid aligned MiddleCenter. All the others use MiddleLeft.
      TaxReturn_WinScreenGrid_Columns.IsFlagged = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxReturn_WinScreenList.Fields.ISFLAGGED, Grids.ColumnType.CheckBox, "Flagged?", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The button column's name comes from a Constants key rather than a silo field, so it is not
      ' one of the list's fields. It is pinned right, ReadWrite while the grid itself is ReadOnly,
      ' and the only column in either grid whose first flag after the permission is True.
      TaxReturn_WinScreenGrid_Columns.EditTaxReturn_ClientButton = New Grids.GridColumn(TAXRETURN_WINSCREENGRID_EDITTAXRETURN_CLIENTBUTTON, Grids.ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.ReadWrite, True, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' This grid is built with the same ReadOnly permission, six False flags and security group
      ' as the complexity grid; only the name, column container and key literal differ.
      TaxReturn_WinScreenGrid = New Grids.Grid("TaxReturn_WinScreenGrid", GetType(TaxReturn_WinScreenGrid_Columns), "WINSCREENID", PermissionType.ReadOnly, False, False, False, False, False, False,
        "TDO Submissions", False, Nothing, Nothing, Nothing, False, False)

      ' The strip receives the five tabs in the order listed, with TAB_MAIN as the second
      ' argument. That is the same constant given to MainTab's Name, so the argument names a tab
      ' that is actually in the list.
      Tabs = New RalnoRo.WinForms.Layout.Tabs.TabStrip(New List(Of RalnoRo.WinForms.Layout.Tabs.Tab)({MainTab, FilingTab, TaxReturnComplexityTab, CCHExportErrorTab, TaxReturn_WinScreenTab}), TAB_MAIN)
      ' This runs last because it needs both the finished strip and the stored _cfg. Calling it
      ' before Tabs is assigned would fail on a Nothing reference.
      Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

  End Class

End Namespace
