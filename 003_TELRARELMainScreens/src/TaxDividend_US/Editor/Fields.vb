' Sets up the controls and key values for a "US Dividend Income" editor screen: header labels,
' Close/Save/Delete buttons, and four input controls, each with its caption label. The constructor
' builds every control except the user-info label. It fixes captions, heights, required flags,
' numeric limits and display formats, and links most controls to the "TDO Submissions" security
' group. The key fields all start as Nothing, except the screen number, and are left for the
' caller to fill in.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Security
Namespace TaxDividend_US.Editor
Public Class Fields
  Implements RalnoRo.WinForms.Interfaces.IFields

  ''' <summary>
  ''' Configuration passed to the constructor and kept for the life of the instance.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
  Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
  Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
  ''' <summary>
  ''' Unlike the other nullable values on this class, this one starts with a fixed value instead of
  ''' Nothing.
  ''' </summary>
  Public Property AppScreenID As Integer? = 4893
  Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
  Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
  Public Property MainDeleteButton As RalnoRo.WinForms.Controls.Buttons.Button

  ''' <summary>
  ''' Nullable so that Nothing can mean "not yet known"; the two Boolean? fields here and below have
  ''' three states: True, False and unset.
  ''' </summary>
  Public Property ClientID As Integer? = Nothing
  Public Property HasProformaData As Boolean? = Nothing

  'Editor Key Fields
  Public Property TaxDividendID As Integer? = Nothing
  ''' <summary>
  ''' Key fields are not set by the constructor; each stays Nothing until the code that opens the
  ''' editor assigns it.
  ''' </summary>
  Public Property TaxReturnID As Integer? = Nothing
  Public Property InclSpouse_IsNo As Boolean? = Nothing
  Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
  Public Property VersionNo As Integer? = Nothing

  Public Property [DividendAmtTextBox_Label] As RalnoRo.WinForms.Controls.Labels.Label
  Public Property [DividendAmtTextBox] As MaskedNumericTextBox(Of Decimal)
  Public Property [PayerNameTextBox_Label] As RalnoRo.WinForms.Controls.Labels.Label
  Public Property [PayerNameTextBox] As NonMaskedTextBox
  Public Property [TaxAmtTextBox_Label] As RalnoRo.WinForms.Controls.Labels.Label
  Public Property [TaxAmtTextBox] As MaskedNumericTextBox(Of Decimal)
  Public Property [TSJTypeIDComboBox_Label] As RalnoRo.WinForms.Controls.Labels.Label
  Public Property [TSJTypeIDComboBox] As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

  Public Sub New(configuration As Configuration)
    _cfg = configuration

    ' Only the title gets a caption here; the subtitle gets a font and colour but its text is left
    ' empty for later.
    HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = System.Drawing.Color.White, .Caption = "US Dividend Income"}
    HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = System.Drawing.Color.Yellow}

    ' The ampersand marks the keyboard access letter. Close is the only main button without a
    ' security group or the IsDataAction flag.
    MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}

    ' Save and Delete are both flagged IsDataAction and bound to the same security group, so
    ' permissions for that group govern both.
    MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
    MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

    MainDeleteButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.IsDataAction = True, .Caption = "&Delete", .Height = 29, .DefaultTabStop = False}
    MainDeleteButton.ControlPermissions.SecurityGroup = "TDO Submissions"

    ' Accepts decimals from 0 to 100,000,000,000. Format "n2" shows two decimals with group
    ' separators, so 1234.5 displays as 1,234.50 under an English culture.
    [DividendAmtTextBox] = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)() With {.Name = "DividendAmtTextBox", .IsRequired = True, .MinValue = 0D, .MaxValue = 100000000000D, .MaxLength = 28, .FormatString = "n2", .Height = 23}
    [DividendAmtTextBox].ControlPermissions.SecurityGroup = "TDO Submissions"
    ' Input controls get DesignPermissionType Hide in addition to the security group. The matching
    ' labels get only the security group.
    [DividendAmtTextBox].ControlPermissions.DesignPermissionType = PermissionType.Hide
    ' The trailing asterisk in the caption matches IsRequired on the text box; fields that are not
    ' required have no asterisk.
    [DividendAmtTextBox_Label] = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Dividend Amt (USD): *"}
    [DividendAmtTextBox_Label].ControlPermissions.SecurityGroup = "TDO Submissions"

    [PayerNameTextBox] = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "PayerNameTextBox", .IsRequired = True, .MaxLength = 100, .Height = 23}
    [PayerNameTextBox].ControlPermissions.SecurityGroup = "TDO Submissions"
    [PayerNameTextBox].ControlPermissions.DesignPermissionType = PermissionType.Hide
    [PayerNameTextBox_Label] = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Payer Name: *"}
    [PayerNameTextBox_Label].ControlPermissions.SecurityGroup = "TDO Submissions"

    ' Uses the same limits and format as the dividend amount but is not marked required, which
    ' matches its "(optional)" caption.
    [TaxAmtTextBox] = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)() With {.Name = "TaxAmtTextBox", .MinValue = 0D, .MaxValue = 100000000000D, .MaxLength = 28, .FormatString = "n2", .Height = 23}
    [TaxAmtTextBox].ControlPermissions.SecurityGroup = "TDO Submissions"
    [TaxAmtTextBox].ControlPermissions.DesignPermissionType = PermissionType.Hide
    [TaxAmtTextBox_Label] = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Tax Withheld (optional):"}
    [TaxAmtTextBox_Label].ControlPermissions.SecurityGroup = "TDO Submissions"

    ' The combo box is required, but no items are added here, so its list must be filled elsewhere
    ' before the user can pick a value.
    [TSJTypeIDComboBox] = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "TSJTypeIDComboBox", .IsRequired = True, .Height = 23}
    [TSJTypeIDComboBox].ControlPermissions.SecurityGroup = "TDO Submissions"
    [TSJTypeIDComboBox].ControlPermissions.DesignPermissionType = PermissionType.Hide
    [TSJTypeIDComboBox_Label] = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Recipient: *"}
    [TSJTypeIDComboBox_Label].ControlPermissions.SecurityGroup = "TDO Submissions"

  End Sub
End Class
End Namespace
