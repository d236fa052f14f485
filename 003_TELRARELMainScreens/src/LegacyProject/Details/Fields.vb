' Builds every control for a read-only details screen for one legacy project record and exposes
' them as properties, with no layout or data binding done here. The constructor creates everything
' in one pass: header labels, four buttons, caption-and-value pairs for the record's fields, two
' section captions, and finally a tab strip holding the single Main tab. Nearly every control is
' tagged with a security group on ControlPermissions, and each value box and the checkbox is also
' marked ReadOnly at design level. The nullable state properties (ClientID, ProjectID and the
' rest) start as Nothing and are only ever filled by other code. The constructor must complete
' before Tabs or any control is used, because no property is lazily created.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings

Namespace LegacyProject.Details

  ''' <summary>
  ''' Only the three header label properties are bound to IFields members through Implements. Every
  ''' other control and state property is reachable only through the concrete Fields type, so code
  ''' that holds an IFields reference sees just the header.
  ''' </summary>
  Public Class Fields : Implements IFields

    ''' <summary>
    ''' Kept for the object's lifetime, but within this class it is read only once: when the
    ''' constructor hands it to the tab strip's custom key handlers.
    ''' </summary>
    Dim _cfg As Configuration

    ''' <summary>
    ''' Takes the screen's configuration and builds all controls in a fixed order, ending with the
    ''' tab strip. The argument is later converted with CType to
    ''' RalnoRo.WinForms.Base.Configuration, so it must be convertible to that type. If the
    ''' conversion fails, the constructor throws after the controls exist but before the key
    ''' handlers are attached.
    ''' </summary>
    Public Sub New(configuration As Configuration)
      _cfg = configuration

      ' The title caption is fixed here, while the subtitle is created without a caption and is
      ' left for other code to fill. Font sizes step down from 14 to 12 to 8.25 points across the
      ' title, subtitle and user-info labels.
      HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White, .Caption = "Legacy Project Details"}
      HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12.0F, False, False), .ForeColor = Color.Yellow}
      ' The caption is built once, at construction, from the current user's display name and role
      ' joined by " - ". For example, a name "N" and role "R" give "N - R". A later change of user
      ' does not update this label. AutoSize is off and the alignment is TopRight, so the text
      ' sits at the top-right of whatever width the layout assigns.
      HeaderPanelUserInfoLabel = New Label() With {.Caption = WFSV.CurrentUser.DisplayName + " - " + WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

      ' The Name "Main" is the same string passed to the TabStrip constructor at the end, so
      ' renaming one without the other breaks that match.
      MainTab = New Tab() With {.Name = "Main", .Caption = "Main Details"}

      ' The tab uses the "Legacy Projects" group, the same group given to every field value box
      ' and caption label below.
      MainTab.ControlPermissions.SecurityGroup = "Legacy Projects"

      ' The two project buttons share the "Projects" group but differ in IsDataAction. Converting
      ' is flagged as a data action, while the ">>" button that opens the converted project is
      ' not. The ampersands in the captions follow the WinForms mnemonic convention, so the P, O
      ' and E access letters on this screen should stay distinct.
      AddProjectButton = New Button() With {.Caption = "Convert to New &Project", .Name = "AddProject", .Height = 29, .IsDataAction = True}
      AddProjectButton.ControlPermissions.SecurityGroup = "Projects"
      EditProjectButton = New Button() With {.Caption = "C&onverted Project >>", .Name = "EditProject", .Height = 29, .IsDataAction = False}
      EditProjectButton.ControlPermissions.SecurityGroup = "Projects"
      ' Flagged as a data action like the convert button. It sits in its own "Legacy Project
      ' Conversion" group, which lets permission on it be set apart from the "Projects" group of
      ' the other two project buttons.
      LegacyProject_CanNotBeConvertedButton = New Button() With {.Caption = "Disable Conversion", .Name = "LegacyProject_CanNotBeConverted", .Height = 29, .IsDataAction = True}
      LegacyProject_CanNotBeConvertedButton.ControlPermissions.SecurityGroup = "Legacy Project Conversion"
      ' The client navigation button is 23 high to match the field rows, unlike the 29-high action
      ' buttons. It belongs to the client group rather than either project group.
      Main_EditClientButton = New Button() With {.Caption = "Cli&ent >>", .Name = "EditClient", .Height = 23, .IsDataAction = False}
      Main_EditClientButton.ControlPermissions.SecurityGroup = "Clients Basic Info"

      ' Date boxes are typed Date? so a record without the date can hold Nothing rather than a
      ' default date. The "dd MMM yyyy" format gives a two-digit day, an abbreviated month name
      ' from the current culture, and a four-digit year. All five date boxes on this screen use
      ' this same format string.
      ActualFinishDateTextBox = New MaskedDateTimeTextBox(Of Date?)() With {.Name = "ActualFinishDateTextBox", .FormatString = "dd MMM yyyy", .Height = 23}
      ActualFinishDateTextBox.ControlPermissions.SecurityGroup = "Legacy Projects"
      ' The ReadOnly design permission is set on every value box and on the checkbox, but never on
      ' labels or buttons. A field added later must repeat both the group line and this line to
      ' match its neighbours.
      ActualFinishDateTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      ActualFinishDateTextBox_Label = New Label With {.Caption = "Actual Finish Date:"}
      ActualFinishDateTextBox_Label.ControlPermissions.SecurityGroup = "Legacy Projects"

      ' Person fields come in pairs: a CCHReportName box and a UserDisplayName box. Here both
      ' carry the caption "Admin:", so they can be told apart only by their Name or property,
      ' never by the caption text.
      AdminCCHReportNameTextBox = New NonMaskedTextBox() With {.Name = "AdminCCHReportNameTextBox", .Height = 23}
      AdminCCHReportNameTextBox.ControlPermissions.SecurityGroup = "Legacy Projects"
      AdminCCHReportNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      AdminCCHReportNameTextBox_Label = New Label With {.Caption = "Admin:"}
      AdminCCHReportNameTextBox_Label.ControlPermissions.SecurityGroup = "Legacy Projects"

      AdminUserDisplayNameTextBox = New NonMaskedTextBox() With {.Name = "AdminUserDisplayNameTextBox", .Height = 23}
      AdminUserDisplayNameTextBox.ControlPermissions.SecurityGroup = "Legacy Projects"
      AdminUserDisplayNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      AdminUserDisplayNameTextBox_Label = New Label With {.Caption = "Admin:"}
      AdminUserDisplayNameTextBox_Label.ControlPermissions.SecurityGroup = "Legacy Projects"

      ' The client ID and sub-ID are plain text boxes, not numeric ones, so their values are shown
      ' as text without numeric formatting.
      CCHClientIDTextBox = New NonMaskedTextBox() With {.Name = "CCHClientIDTextBox", .Height = 23}
      CCHClientIDTextBox.ControlPermissions.SecurityGroup = "Legacy Projects"
      CCHClientIDTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      CCHClientIDTextBox_Label = New Label With {.Caption = "Client ID:"}
      CCHClientIDTextBox_Label.ControlPermissions.SecurityGroup = "Legacy Projects"

      CCHClientSubIDTextBox = New NonMaskedTextBox() With {.Name = "CCHClientSubIDTextBox", .Height = 23}
      CCHClientSubIDTextBox.ControlPermissions.SecurityGroup = "Legacy Projects"
      CCHClientSubIDTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      CCHClientSubIDTextBox_Label = New Label With {.Caption = "Sub ID:"}
      CCHClientSubIDTextBox_Label.ControlPermissions.SecurityGroup = "Legacy Projects"

      ' Shares the caption "Complexity:" with ProjectComplexityNameTextBox further down. As with
      ' the person pairs, only the Name separates the two.
      CCHProjectComplexityTextBox = New NonMaskedTextBox() With {.Name = "CCHProjectComplexityTextBox", .Height = 23}
      CCHProjectComplexityTextBox.ControlPermissions.SecurityGroup = "Legacy Projects"
      CCHProjectComplexityTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      CCHProjectComplexityTextBox_Label = New Label With {.Caption = "Complexity:"}
      CCHProjectComplexityTextBox_Label.ControlPermissions.SecurityGroup = "Legacy Projects"

      CCHProjectIDTextBox = New NonMaskedTextBox() With {.Name = "CCHProjectIDTextBox", .Height = 23}
      CCHProjectIDTextBox.ControlPermissions.SecurityGroup = "Legacy Projects"
      CCHProjectIDTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      CCHProjectIDTextBox_Label = New Label With {.Caption = "Project ID:"}
      CCHProjectIDTextBox_Label.ControlPermissions.SecurityGroup = "Legacy Projects"

      ClientNameTextBox = New NonMaskedTextBox() With {.Name = "ClientNameTextBox", .Height = 23}
      ClientNameTextBox.ControlPermissions.SecurityGroup = "Legacy Projects"
      ClientNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      ClientNameTextBox_Label = New Label With {.Caption = "Client:"}
      ClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Legacy Projects"

      ' The captions of this pair differ: "Coordinator - ETO & CT:" here against "Coordinator:"
      ' for the display-name box. The same happens for the salesperson and tax-contact pairs,
      ' while the other pairs repeat one caption.
      CoordinatorCCHReportNameTextBox = New NonMaskedTextBox() With {.Name = "CoordinatorCCHReportNameTextBox", .Height = 23}
      CoordinatorCCHReportNameTextBox.ControlPermissions.SecurityGroup = "Legacy Projects"
      CoordinatorCCHReportNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      CoordinatorCCHReportNameTextBox_Label = New Label With {.Caption = "Coordinator - ETO & CT:"}
      CoordinatorCCHReportNameTextBox_Label.ControlPermissions.SecurityGroup = "Legacy Projects"

      CoordinatorUserDisplayNameTextBox = New NonMaskedTextBox() With {.Name = "CoordinatorUserDisplayNameTextBox", .Height = 23}
      CoordinatorUserDisplayNameTextBox.ControlPermissions.SecurityGroup = "Legacy Projects"
      CoordinatorUserDisplayNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      CoordinatorUserDisplayNameTextBox_Label = New Label With {.Caption = "Coordinator:"}
      CoordinatorUserDisplayNameTextBox_Label.ControlPermissions.SecurityGroup = "Legacy Projects"

      ' End point and tax year are shown as free text through non-masked boxes, not through typed
      ' numeric or date boxes.
      EndPointTextTextBox = New NonMaskedTextBox() With {.Name = "EndPointTextTextBox", .Height = 23}
      EndPointTextTextBox.ControlPermissions.SecurityGroup = "Legacy Projects"
      EndPointTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      EndPointTextTextBox_Label = New Label With {.Caption = "End Point:"}
      EndPointTextTextBox_Label.ControlPermissions.SecurityGroup = "Legacy Projects"

      FileHolderCCHReportNameTextBox = New NonMaskedTextBox() With {.Name = "FileHolderCCHReportNameTextBox", .Height = 23}
      FileHolderCCHReportNameTextBox.ControlPermissions.SecurityGroup = "Legacy Projects"
      FileHolderCCHReportNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      FileHolderCCHReportNameTextBox_Label = New Label With {.Caption = "File Holder:"}
      FileHolderCCHReportNameTextBox_Label.ControlPermissions.SecurityGroup = "Legacy Projects"

      FileHolderUserDisplayNameTextBox = New NonMaskedTextBox() With {.Name = "FileHolderUserDisplayNameTextBox", .Height = 23}
      FileHolderUserDisplayNameTextBox.ControlPermissions.SecurityGroup = "Legacy Projects"
      FileHolderUserDisplayNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      FileHolderUserDisplayNameTextBox_Label = New Label With {.Caption = "File Holder:"}
      FileHolderUserDisplayNameTextBox_Label.ControlPermissions.SecurityGroup = "Legacy Projects"

      ' Another nullable date box with the same format string and permissions as the actual-finish
      ' date.
      FrontLoadDateTextBox = New MaskedDateTimeTextBox(Of Date?)() With {.Name = "FrontLoadDateTextBox", .FormatString = "dd MMM yyyy", .Height = 23}
      FrontLoadDateTextBox.ControlPermissions.SecurityGroup = "Legacy Projects"
      FrontLoadDateTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      FrontLoadDateTextBox_Label = New Label With {.Caption = "Frontload Date:"}
      FrontLoadDateTextBox_Label.ControlPermissions.SecurityGroup = "Legacy Projects"

      FrontloaderCCHReportNameTextBox = New NonMaskedTextBox() With {.Name = "FrontloaderCCHReportNameTextBox", .Height = 23}
      FrontloaderCCHReportNameTextBox.ControlPermissions.SecurityGroup = "Legacy Projects"
      FrontloaderCCHReportNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      FrontloaderCCHReportNameTextBox_Label = New Label With {.Caption = "Frontloader:"}
      FrontloaderCCHReportNameTextBox_Label.ControlPermissions.SecurityGroup = "Legacy Projects"

      FrontloaderUserDisplayNameTextBox = New NonMaskedTextBox() With {.Name = "FrontloaderUserDisplayNameTextBox", .Height = 23}
      FrontloaderUserDisplayNameTextBox.ControlPermissions.SecurityGroup = "Legacy Projects"
      FrontloaderUserDisplayNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      FrontloaderUserDisplayNameTextBox_Label = New Label With {.Caption = "Frontloader:"}
      FrontloaderUserDisplayNameTextBox_Label.ControlPermissions.SecurityGroup = "Legacy Projects"

      ' The only checkbox on the screen. It receives the same group and ReadOnly design permission
      ' as the text boxes, with its caption in a separate label.
      IsNotCompleteCheckBox = New CheckBox() With {.Name = "IsNotCompleteCheckBox", .Height = 23}
      IsNotCompleteCheckBox.ControlPermissions.SecurityGroup = "Legacy Projects"
      IsNotCompleteCheckBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      IsNotCompleteCheckBox_Label = New Label With {.Caption = "Not Complete?:"}
      IsNotCompleteCheckBox_Label.ControlPermissions.SecurityGroup = "Legacy Projects"

      ' Typed Integer, not Integer?, so unlike the date boxes it cannot hold Nothing, and a
      ' missing value has no state distinct from a number. The "n0" format shows a group separator
      ' and no decimals; for example, 1234 appears as "1,234" under an English culture.
      MIDaysTextBox = New MaskedNumericTextBox(Of Integer)() With {.Name = "MIDaysTextBox", .FormatString = "n0", .Height = 23}
      MIDaysTextBox.ControlPermissions.SecurityGroup = "Legacy Projects"
      MIDaysTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      MIDaysTextBox_Label = New Label With {.Caption = "MI Days:"}
      MIDaysTextBox_Label.ControlPermissions.SecurityGroup = "Legacy Projects"

      ' The three MI date boxes repeat the date pattern above: each is nullable, uses the "dd MMM
      ' yyyy" format and is marked ReadOnly.
      MIReceivedDateTextBox = New MaskedDateTimeTextBox(Of Date?)() With {.Name = "MIReceivedDateTextBox", .FormatString = "dd MMM yyyy", .Height = 23}
      MIReceivedDateTextBox.ControlPermissions.SecurityGroup = "Legacy Projects"
      MIReceivedDateTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      MIReceivedDateTextBox_Label = New Label With {.Caption = "MI - Received Date:"}
      MIReceivedDateTextBox_Label.ControlPermissions.SecurityGroup = "Legacy Projects"

      MISentToClientDateTextBox = New MaskedDateTimeTextBox(Of Date?)() With {.Name = "MISentToClientDateTextBox", .FormatString = "dd MMM yyyy", .Height = 23}
      MISentToClientDateTextBox.ControlPermissions.SecurityGroup = "Legacy Projects"
      MISentToClientDateTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      MISentToClientDateTextBox_Label = New Label With {.Caption = "MI - Sent To Client Date:"}
      MISentToClientDateTextBox_Label.ControlPermissions.SecurityGroup = "Legacy Projects"

      MISentToTCDateTextBox = New MaskedDateTimeTextBox(Of Date?)() With {.Name = "MISentToTCDateTextBox", .FormatString = "dd MMM yyyy", .Height = 23}
      MISentToTCDateTextBox.ControlPermissions.SecurityGroup = "Legacy Projects"
      MISentToTCDateTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      MISentToTCDateTextBox_Label = New Label With {.Caption = "MI - Sent To TC Date:"}
      MISentToTCDateTextBox_Label.ControlPermissions.SecurityGroup = "Legacy Projects"

      OfficeNameTextBox = New NonMaskedTextBox() With {.Name = "OfficeNameTextBox", .Height = 23}
      OfficeNameTextBox.ControlPermissions.SecurityGroup = "Legacy Projects"
      OfficeNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      OfficeNameTextBox_Label = New Label With {.Caption = "Office:"}
      OfficeNameTextBox_Label.ControlPermissions.SecurityGroup = "Legacy Projects"

      PreparerCCHReportNameTextBox = New NonMaskedTextBox() With {.Name = "PreparerCCHReportNameTextBox", .Height = 23}
      PreparerCCHReportNameTextBox.ControlPermissions.SecurityGroup = "Legacy Projects"
      PreparerCCHReportNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      PreparerCCHReportNameTextBox_Label = New Label With {.Caption = "Preparer:"}
      PreparerCCHReportNameTextBox_Label.ControlPermissions.SecurityGroup = "Legacy Projects"

      PreparerUserDisplayNameTextBox = New NonMaskedTextBox() With {.Name = "PreparerUserDisplayNameTextBox", .Height = 23}
      PreparerUserDisplayNameTextBox.ControlPermissions.SecurityGroup = "Legacy Projects"
      PreparerUserDisplayNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      PreparerUserDisplayNameTextBox_Label = New Label With {.Caption = "Preparer:"}
      PreparerUserDisplayNameTextBox_Label.ControlPermissions.SecurityGroup = "Legacy Projects"


      ' This is the second box captioned "Complexity:", matching CCHProjectComplexityTextBox
      ' above, and it follows the pairing of a CCH-prefixed box with an unprefixed box.
      ProjectComplexityNameTextBox = New NonMaskedTextBox() With {.Name = "ProjectComplexityNameTextBox", .Height = 23}
      ProjectComplexityNameTextBox.ControlPermissions.SecurityGroup = "Legacy Projects"
      ProjectComplexityNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      ProjectComplexityNameTextBox_Label = New Label With {.Caption = "Complexity:"}
      ProjectComplexityNameTextBox_Label.ControlPermissions.SecurityGroup = "Legacy Projects"

      ProjectNameTextBox = New NonMaskedTextBox() With {.Name = "ProjectNameTextBox", .Height = 23}
      ProjectNameTextBox.ControlPermissions.SecurityGroup = "Legacy Projects"
      ProjectNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      ProjectNameTextBox_Label = New Label With {.Caption = "Project Name:"}
      ProjectNameTextBox_Label.ControlPermissions.SecurityGroup = "Legacy Projects"

      ProjectOfficeTextBox = New NonMaskedTextBox() With {.Name = "ProjectOfficeTextBox", .Height = 23}
      ProjectOfficeTextBox.ControlPermissions.SecurityGroup = "Legacy Projects"
      ProjectOfficeTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      ProjectOfficeTextBox_Label = New Label With {.Caption = "Project Office:"}
      ProjectOfficeTextBox_Label.ControlPermissions.SecurityGroup = "Legacy Projects"

      ' The caption reads "Status At Migration:", so the text shown is the status value supplied
      ' to this box, whatever the source.
      ProjectStatusTextBox = New NonMaskedTextBox() With {.Name = "ProjectStatusTextBox", .Height = 23}
      ProjectStatusTextBox.ControlPermissions.SecurityGroup = "Legacy Projects"
      ProjectStatusTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      ProjectStatusTextBox_Label = New Label With {.Caption = "Status At Migration:"}
      ProjectStatusTextBox_Label.ControlPermissions.SecurityGroup = "Legacy Projects"

      ProjectTypeCodeTextBox = New NonMaskedTextBox() With {.Name = "ProjectTypeCodeTextBox", .Height = 23}
      ProjectTypeCodeTextBox.ControlPermissions.SecurityGroup = "Legacy Projects"
      ProjectTypeCodeTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      ProjectTypeCodeTextBox_Label = New Label With {.Caption = "Project Type:"}
      ProjectTypeCodeTextBox_Label.ControlPermissions.SecurityGroup = "Legacy Projects"

      ReviewerCCHReportNameTextBox = New NonMaskedTextBox() With {.Name = "ReviewerCCHReportNameTextBox", .Height = 23}
      ReviewerCCHReportNameTextBox.ControlPermissions.SecurityGroup = "Legacy Projects"
      ReviewerCCHReportNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      ReviewerCCHReportNameTextBox_Label = New Label With {.Caption = "Reviewer:"}
      ReviewerCCHReportNameTextBox_Label.ControlPermissions.SecurityGroup = "Legacy Projects"

      ReviewerUserDisplayNameTextBox = New NonMaskedTextBox() With {.Name = "ReviewerUserDisplayNameTextBox", .Height = 23}
      ReviewerUserDisplayNameTextBox.ControlPermissions.SecurityGroup = "Legacy Projects"
      ReviewerUserDisplayNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      ReviewerUserDisplayNameTextBox_Label = New Label With {.Caption = "Reviewer:"}
      ReviewerUserDisplayNameTextBox_Label.ControlPermissions.SecurityGroup = "Legacy Projects"

      ' Here the CCH-side caption is "Initial Client Contact:", while the display-name box below
      ' uses "Salesperson:".
      SalesPersonCCHReportNameTextBox = New NonMaskedTextBox() With {.Name = "SalesPersonCCHReportNameTextBox", .Height = 23}
      SalesPersonCCHReportNameTextBox.ControlPermissions.SecurityGroup = "Legacy Projects"
      SalesPersonCCHReportNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      SalesPersonCCHReportNameTextBox_Label = New Label With {.Caption = "Initial Client Contact:"}
      SalesPersonCCHReportNameTextBox_Label.ControlPermissions.SecurityGroup = "Legacy Projects"

      SalesPersonUserDisplayNameTextBox = New NonMaskedTextBox() With {.Name = "SalesPersonUserDisplayNameTextBox", .Height = 23}
      SalesPersonUserDisplayNameTextBox.ControlPermissions.SecurityGroup = "Legacy Projects"
      SalesPersonUserDisplayNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      SalesPersonUserDisplayNameTextBox_Label = New Label With {.Caption = "Salesperson:"}
      SalesPersonUserDisplayNameTextBox_Label.ControlPermissions.SecurityGroup = "Legacy Projects"

      SignerCCHReportNameTextBox = New NonMaskedTextBox() With {.Name = "SignerCCHReportNameTextBox", .Height = 23}
      SignerCCHReportNameTextBox.ControlPermissions.SecurityGroup = "Legacy Projects"
      SignerCCHReportNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      SignerCCHReportNameTextBox_Label = New Label With {.Caption = "Signer:"}
      SignerCCHReportNameTextBox_Label.ControlPermissions.SecurityGroup = "Legacy Projects"

      SignerUserDisplayNameTextBox = New NonMaskedTextBox() With {.Name = "SignerUserDisplayNameTextBox", .Height = 23}
      SignerUserDisplayNameTextBox.ControlPermissions.SecurityGroup = "Legacy Projects"
      SignerUserDisplayNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      SignerUserDisplayNameTextBox_Label = New Label With {.Caption = "Signer:"}
      SignerUserDisplayNameTextBox_Label.ControlPermissions.SecurityGroup = "Legacy Projects"

      TaxContactCCHReportNameTextBox = New NonMaskedTextBox() With {.Name = "TaxContactCCHReportNameTextBox", .Height = 23}
      TaxContactCCHReportNameTextBox.ControlPermissions.SecurityGroup = "Legacy Projects"
      TaxContactCCHReportNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      TaxContactCCHReportNameTextBox_Label = New Label With {.Caption = "Tax Contact:"}
      TaxContactCCHReportNameTextBox_Label.ControlPermissions.SecurityGroup = "Legacy Projects"

      ' The display-name caption here is "Tax Contact / Coordinator:", which differs from the
      ' CCH-side "Tax Contact:".
      TaxContactUserDisplayNameTextBox = New NonMaskedTextBox() With {.Name = "TaxContactUserDisplayNameTextBox", .Height = 23}
      TaxContactUserDisplayNameTextBox.ControlPermissions.SecurityGroup = "Legacy Projects"
      TaxContactUserDisplayNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      TaxContactUserDisplayNameTextBox_Label = New Label With {.Caption = "Tax Contact / Coordinator:"}
      TaxContactUserDisplayNameTextBox_Label.ControlPermissions.SecurityGroup = "Legacy Projects"

      ' Tax year is shown as text, separate from the integer TaxYearFrom and TaxYearTo state
      ' properties. Nothing in this class links the box to those two values.
      TaxYearTextTextBox = New NonMaskedTextBox() With {.Name = "TaxYearTextTextBox", .Height = 23}
      TaxYearTextTextBox.ControlPermissions.SecurityGroup = "Legacy Projects"
      TaxYearTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      TaxYearTextTextBox_Label = New Label With {.Caption = "Tax Year:"}
      TaxYearTextTextBox_Label.ControlPermissions.SecurityGroup = "Legacy Projects"

      ' The two section captions get neither a Name nor a security group, unlike the field labels,
      ' so permission settings on "Legacy Projects" are not applied to them here.
      LegacyProjectText_Label = New Label() With {.Caption = "Legacy CCH Data"}
      MappedToText_Label = New Label() With {.Caption = "Mapped to Total Tax Data"}

      ' The strip is built last, from a new list that contains only MainTab, and "Main" is passed
      ' alongside it. None of the field controls are added to the tab here; placing them is left
      ' to other code.
      Tabs = New TabStrip(New List(Of Tab)({MainTab}), "Main")
      ' Attaches custom key handling to the strip using the stored configuration. This is the only
      ' use of _cfg in the class.
      Tabs.UseCustomKeyHandlers(CType(_cfg, RalnoRo.WinForms.Base.Configuration))
    End Sub

#Region "Properties"

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
    ''' <summary>
    ''' Starts at a fixed integer identifier. Because the property is nullable and has a public
    ''' setter, callers can replace it or clear it.
    ''' </summary>
    Public Property AppScreenID As Integer? = 4742

    ''' <summary>
    ''' Both are assigned in the constructor. Setting MainTab afterwards does not change Tabs, whose
    ''' list was built around the original tab object.
    ''' </summary>
    Public Property Tabs As TabStrip
    Public Property MainTab As Tab

    ''' <summary>
    ''' These are created with their captions and security groups already set. Assigning a new
    ''' button through any of these setters bypasses that setup.
    ''' </summary>
    Public Property AddProjectButton As Button
    Public Property EditProjectButton As Button
    Public Property LegacyProject_CanNotBeConvertedButton As Button
    Public Property Main_EditClientButton As Button

    ''' <summary>
    ''' These state properties are all Nothing until other code sets them, and nothing in this class
    ''' reads them. CanNotBeConverted, IsConvertible and IsNotConvertible are independent Boolean?
    ''' values, and no code here keeps them consistent with one another.
    ''' </summary>
    Public Property CanNotBeConverted As Boolean? = Nothing
    Public Property ClientID As Integer? = Nothing
    Public Property HasProject As Boolean? = Nothing
    Public Property IsConvertible As Boolean? = Nothing
    Public Property IsNotConvertible As Boolean? = Nothing
    Public Property LegacyProjectFullName As String = Nothing
    Public Property LegacyProjectID As Integer? = Nothing
    Public Property ProjectComplexityID As Integer? = Nothing
    Public Property ProjectID As Integer? = Nothing
    Public Property ProjectTypeID As Integer? = Nothing
    ''' <summary>
    ''' The tax years are stored as a nullable from-and-to pair of integers, with no check here that
    ''' From is not greater than To.
    ''' </summary>
    Public Property TaxYearFrom As Integer? = Nothing
    Public Property TaxYearTo As Integer? = Nothing

    ''' <summary>
    ''' These section caption labels are created in the constructor with captions only.
    ''' </summary>
    Public Property LegacyProjectText_Label As Label
    Public Property MappedToText_Label As Label

    ''' <summary>
    ''' Each field has a caption label and a value control, both with public setters. A replacement
    ''' assigned after construction arrives without the security group, the ReadOnly design
    ''' permission, Name or format string that the constructor applied.
    ''' </summary>
    Public Property ActualFinishDateTextBox_Label As Label
    Public Property ActualFinishDateTextBox As MaskedDateTimeTextBox(Of Date?)
    Public Property AdminCCHReportNameTextBox_Label As Label
    Public Property AdminCCHReportNameTextBox As NonMaskedTextBox
    Public Property AdminUserDisplayNameTextBox_Label As Label
    Public Property AdminUserDisplayNameTextBox As NonMaskedTextBox
    Public Property CCHClientIDTextBox_Label As Label
    Public Property CCHClientIDTextBox As NonMaskedTextBox
    Public Property CCHClientSubIDTextBox_Label As Label
    Public Property CCHClientSubIDTextBox As NonMaskedTextBox
    Public Property CCHProjectComplexityTextBox_Label As Label
    Public Property CCHProjectComplexityTextBox As NonMaskedTextBox
    Public Property CCHProjectIDTextBox_Label As Label
    Public Property CCHProjectIDTextBox As NonMaskedTextBox
    Public Property ClientNameTextBox_Label As Label
    Public Property ClientNameTextBox As NonMaskedTextBox
    Public Property CoordinatorCCHReportNameTextBox_Label As Label
    Public Property CoordinatorCCHReportNameTextBox As NonMaskedTextBox
    Public Property CoordinatorUserDisplayNameTextBox_Label As Label
    Public Property CoordinatorUserDisplayNameTextBox As NonMaskedTextBox
    Public Property EndPointTextTextBox_Label As Label
    Public Property EndPointTextTextBox As NonMaskedTextBox
    Public Property FileHolderCCHReportNameTextBox_Label As Label
    Public Property FileHolderCCHReportNameTextBox As NonMaskedTextBox
    Public Property FileHolderUserDisplayNameTextBox_Label As Label
    Public Property FileHolderUserDisplayNameTextBox As NonMaskedTextBox
    Public Property FrontLoadDateTextBox_Label As Label
    Public Property FrontLoadDateTextBox As MaskedDateTimeTextBox(Of Date?)
    Public Property FrontloaderCCHReportNameTextBox_Label As Label
    Public Property FrontloaderCCHReportNameTextBox As NonMaskedTextBox
    Public Property FrontloaderUserDisplayNameTextBox_Label As Label
    Public Property FrontloaderUserDisplayNameTextBox As NonMaskedTextBox
    Public Property IsNotCompleteCheckBox_Label As Label
    Public Property IsNotCompleteCheckBox As CheckBox
    Public Property MIDaysTextBox_Label As Label
    ''' <summary>
    ''' The only numeric box on the screen, typed Integer and formatted "n0" in the constructor.
    ''' </summary>
    Public Property MIDaysTextBox As MaskedNumericTextBox(Of Integer)
    Public Property MIReceivedDateTextBox_Label As Label
    Public Property MIReceivedDateTextBox As MaskedDateTimeTextBox(Of Date?)
    Public Property MISentToClientDateTextBox_Label As Label
    Public Property MISentToClientDateTextBox As MaskedDateTimeTextBox(Of Date?)
    Public Property MISentToTCDateTextBox_Label As Label
    Public Property MISentToTCDateTextBox As MaskedDateTimeTextBox(Of Date?)
    Public Property OfficeNameTextBox_Label As Label
    Public Property OfficeNameTextBox As NonMaskedTextBox
    Public Property PreparerCCHReportNameTextBox_Label As Label
    Public Property PreparerCCHReportNameTextBox As NonMaskedTextBox
    Public Property PreparerUserDisplayNameTextBox_Label As Label
    Public Property PreparerUserDisplayNameTextBox As NonMaskedTextBox
    Public Property ProjectComplexityNameTextBox_Label As Label
    Public Property ProjectComplexityNameTextBox As NonMaskedTextBox
    Public Property ProjectNameTextBox_Label As Label
    Public Property ProjectNameTextBox As NonMaskedTextBox
    Public Property ProjectOfficeTextBox_Label As Label
    Public Property ProjectOfficeTextBox As NonMaskedTextBox
    Public Property ProjectStatusTextBox_Label As Label
    Public Property ProjectStatusTextBox As NonMaskedTextBox
    Public Property ProjectTypeCodeTextBox_Label As Label
    Public Property ProjectTypeCodeTextBox As NonMaskedTextBox
    Public Property ReviewerCCHReportNameTextBox_Label As Label
    Public Property ReviewerCCHReportNameTextBox As NonMaskedTextBox
    Public Property ReviewerUserDisplayNameTextBox_Label As Label
    Public Property ReviewerUserDisplayNameTextBox As NonMaskedTextBox
    Public Property SalesPersonCCHReportNameTextBox_Label As Label
    Public Property SalesPersonCCHReportNameTextBox As NonMaskedTextBox
    Public Property SalesPersonUserDisplayNameTextBox_Label As Label
    Public Property SalesPersonUserDisplayNameTextBox As NonMaskedTextBox
    Public Property SignerCCHReportNameTextBox_Label As Label
    Public Property SignerCCHReportNameTextBox As NonMaskedTextBox
    Public Property SignerUserDisplayNameTextBox_Label As Label
    Public Property SignerUserDisplayNameTextBox As NonMaskedTextBox
    Public Property TaxContactCCHReportNameTextBox_Label As Label
    Public Property TaxContactCCHReportNameTextBox As NonMaskedTextBox
    Public Property TaxContactUserDisplayNameTextBox_Label As Label
    Public Property TaxContactUserDisplayNameTextBox As NonMaskedTextBox
    Public Property TaxYearTextTextBox_Label As Label
    Public Property TaxYearTextTextBox As NonMaskedTextBox

#End Region

  End Class

End Namespace
