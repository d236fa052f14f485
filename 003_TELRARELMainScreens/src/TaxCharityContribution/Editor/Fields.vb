' Builds the full set of labels, buttons and input controls for an editor that records a non-cash
' charitable contribution, and exposes each one as a property. Every control is created and
' configured once in the constructor. Each input is paired with a caption label, and nearly every
' control is placed in the same security group. Editable inputs get the Edit design permission,
' while the address box gets View. Alongside the controls the class carries nullable record
' identifiers, which start as Nothing and are not set anywhere in this class.
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.DateTimePickers

Namespace TaxCharityContribution.Editor

  Public Class Fields
    Implements IFields

#Region " Private Vars "

    ''' <summary>
    ''' Assigned once in the constructor; ReadOnly prevents any later reassignment.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#End Region

#Region " Constructor "

    Public Sub New(configuration As Configuration)
      _cfg = configuration

      ' The title gets a fixed caption, but the subtitle has none here, so it stays empty until
      ' something else assigns it.
      HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White, .Caption = "US Non-Cash Charitable Contribution"}
      HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12.0F, False, False), .ForeColor = Color.Yellow}

      ' Unlike Save and Delete, Close is neither flagged IsDataAction nor given a security group.
      MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}

      ' Save and Delete are marked as data actions and restricted to the same security group as
      ' the fields they act on.
      MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
      MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

      MainDeleteButton = New Button With {.IsDataAction = True, .Caption = "&Delete", .Height = 29, .DefaultTabStop = False}
      MainDeleteButton.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' This button is in the security group but has IsDataAction set to False, unlike Save and
      ' Delete.
      Main_EditAddressButton = New Button With {.Caption = ">>", .Name = "EditAddress", .Height = 23, .IsDataAction = False}
      Main_EditAddressButton.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' Required, and capped at 100 characters.
      CharityNameTextBox = New NonMaskedTextBox With {.Name = "CharityNameTextBox", .IsRequired = True, .MaxLength = 100, .Height = 23}
      CharityNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      CharityNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
      CharityNameTextBox_Label = New Label With {.Caption = "Charity / Organization Name: *"}
      CharityNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' Accepts 0 up to 100000000000. Format "n2" shows two decimals with group separators, so in
      ' a comma-grouping culture 1234.5 displays as 1,234.50. MaxLength 28 limits how many
      ' characters can be typed.
      CostAmtTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "CostAmtTextBox", .IsRequired = True, .MinValue = 0D, .MaxValue = 100000000000D, .MaxLength = 28, .FormatString = "n2", .Height = 23}
      CostAmtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      CostAmtTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
      CostAmtTextBox_Label = New Label With {.Caption = "Cost Value (USD): *"}
      CostAmtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' CDate parses with the current culture, but "01/01/1900" and "01/01/2050" read the same in
      ' day-first and month-first order because day and month are both 1. The display format is a
      ' two-digit day, an abbreviated month name and a four-digit year.
      DonationDateDatePicker = New DatePicker With {.Name = "DonationDateDatePicker", .IsRequired = True, .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .FormatString = "dd MMM yyyy", .Height = 23}
      DonationDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
      DonationDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Edit
      DonationDateDatePicker_Label = New Label With {.Caption = "Property Donation Date: *"}
      DonationDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' Uses the same range, length and format as the cost box, so both amounts are entered on the
      ' same scale.
      FairMarketValueTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "FairMarketValueTextBox", .IsRequired = True, .MinValue = 0D, .MaxValue = 100000000000D, .MaxLength = 28, .FormatString = "n2", .Height = 23}
      FairMarketValueTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      FairMarketValueTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
      FairMarketValueTextBox_Label = New Label With {.Caption = "Fair Market Value (USD): *"}
      FairMarketValueTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' This is the only input that is not required. It is multi-line and allows up to 250000
      ' characters, and its label captions it as the property description.
      NotesTextBox = New NonMaskedTextBox With {.Name = "NotesTextBox", .MaxLength = 250000, .IsMultiLine = True, .Height = 23}
      NotesTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      NotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
      NotesTextBox_Label = New Label With {.Caption = "Property Description:"}
      NotesTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' Configured exactly like the donation date picker: required, with the same range and
      ' format.
      PropertyAcquiredDateDatePicker = New DatePicker With {.Name = "PropertyAcquiredDateDatePicker", .IsRequired = True, .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .FormatString = "dd MMM yyyy", .Height = 23}
      PropertyAcquiredDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
      PropertyAcquiredDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Edit
      PropertyAcquiredDateDatePicker_Label = New Label With {.Caption = "Property Acquired Date: *"}
      PropertyAcquiredDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' Gets the View design permission instead of Edit, and unlike the other inputs it sets no
      ' MaxLength.
      CharityFullAddressTextBox = New NonMaskedTextBox With {.Name = "CharityFullAddressTextBox", .IsMultiLine = True, .Height = 23}
      CharityFullAddressTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      CharityFullAddressTextBox.ControlPermissions.DesignPermissionType = PermissionType.View
      CharityFullAddressTextBox_Label = New Label With {.Caption = "Charity Address *:"}
      CharityFullAddressTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
    End Sub

#End Region

#Region "IFields Implementation "

    Public Property HeaderPanelTitleLabel() As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel() As Label Implements IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' Not created in the constructor, so it is Nothing until assigned from outside.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel() As Label Implements IFields.HeaderPanelUserInfoLabel
    ''' <summary>
    ''' Initialised to a fixed value rather than Nothing, unlike the identifier properties below.
    ''' </summary>
    Public Property AppScreenID() As Integer? = 4960

    Public Property MainSaveButton() As Button
    Public Property MainCancelButton() As Button
    Public Property MainDeleteButton() As Button

    Public Property Main_EditAddressButton() As Button

#End Region

#Region " Business Fields "

    ''' <summary>
    ''' All three identifiers default to Nothing, and nothing in this class assigns them.
    ''' </summary>
    Public Property CharityAddressID() As Integer? = Nothing
    Public Property TaxCharityContributionID() As Integer? = Nothing

    Public Property TaxReturnID() As Integer? = Nothing

    Public Property CharityNameTextBox_Label As Label
    Public Property CharityNameTextBox As NonMaskedTextBox

    Public Property CostAmtTextBox_Label As Label
    Public Property CostAmtTextBox As MaskedNumericTextBox(Of Decimal)

    Public Property DonationDateDatePicker_Label As Label
    Public Property DonationDateDatePicker As DatePicker


    Public Property FairMarketValueTextBox_Label As Label
    Public Property FairMarketValueTextBox As MaskedNumericTextBox(Of Decimal)

    Public Property NotesTextBox_Label As Label
    Public Property NotesTextBox As NonMaskedTextBox

    Public Property PropertyAcquiredDateDatePicker_Label As Label
    Public Property PropertyAcquiredDateDatePicker As DatePicker

    Public Property CharityFullAddressTextBox_Label As Label
    Public Property CharityFullAddressTextBox As NonMaskedTextBox

#End Region

  End Class

End Namespace
