' Builds the header labels, action buttons and input controls of the IRA contribution editor, and
' carries the nullable IDs and flags the editor works with. The constructor creates the controls
' and sets their captions, heights, validation limits and permission settings. Each input and its
' label get the same security group, so permissions are set on a field and its caption together.
' The three header labels are exposed through IFields.
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Security

Namespace TaxIRAContribution.Editor
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Set once from the constructor; no other member of this class reads it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(ByVal configuration As Configuration)


        ' Writes the backing field of the auto-implemented AppScreenID property directly, so
        ' AppScreenID reads 4927 from construction on.
        _AppScreenID = 4927
        _cfg = configuration

        HeaderPanelTitleLabel = New Label() With {
            .Font = StyleHelper.GetFont(14),
            .ForeColor = Color.White,
            .Caption = "IRA Contribution"}

        HeaderPanelSubTitleLabel = New Label() With {
            .Font = StyleHelper.GetFont(12),
            .ForeColor = Color.Yellow}

        ' Unlike Save and Delete, Close gets no data-action flag and no security group.
        MainCancelButton = New Button() With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}

        MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

        MainDeleteButton = New Button With {.IsDataAction = True, .Caption = "&Delete", .Height = 29, .DefaultTabStop = False}
        MainDeleteButton.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' Required and limited to 0 through 100,000,000,000. The n2 format shows 1234.5 as
        ' 1,234.50 under an en-US culture, and MaxLength 28 caps the typed text.
        ContributionAmtTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "ContributionAmtTextBox", .IsRequired = True, .MinValue = 0.0, .MaxValue = 100000000000D, .MaxLength = 28, .FormatString = "n2", .Height = 23}
        ContributionAmtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        ' The amount, IRA type and contributor inputs use DenyDisplay as their design permission
        ' type, while their labels get only the security group.
        ContributionAmtTextBox.ControlPermissions.DesignPermissionType = PermissionType.DenyDisplay
        ContributionAmtTextBox_Label = New Label() With {.Caption = "Contribution Amount (USD): *"}
        ContributionAmtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        IRATypeIDComboBox = New ComboBox With {.Name = "IRATypeIDComboBox", .IsRequired = True, .Height = 23}
        IRATypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        IRATypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.DenyDisplay
        IRATypeIDComboBox_Label = New Label() With {.Caption = "IRA Type: *"}
        IRATypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' Unlike the current-year amount, this box is optional, has no minimum or maximum, and
        ' uses DenyEditable rather than DenyDisplay.
        PriorYearContributionAmtTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "PriorYearContributionAmtTextBox", .FormatString = "n2", .Height = 23}
        PriorYearContributionAmtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        PriorYearContributionAmtTextBox.ControlPermissions.DesignPermissionType = PermissionType.DenyEditable
        PriorYearContributionAmtTextBox_Label = New Label() With {.Caption = "Contribution Prior Year Value (USD):"}
        PriorYearContributionAmtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        TSJTypeIDComboBox = New ComboBox With {.Name = "TSJTypeIDComboBox", .IsRequired = True, .Height = 23}
        TSJTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        TSJTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.DenyDisplay
        TSJTypeIDComboBox_Label = New Label() With {.Caption = "Contributor: *"}
        TSJTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

    End Sub

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

    ''' <summary>
    ''' Nullable, though the constructor always assigns it.
    ''' </summary>
    Public Property AppScreenID As Integer?

    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button
    Public Property MainDeleteButton As Button

    ''' <summary>
    ''' These context values start as Nothing so that an unset ID or flag can be told apart from 0
    ''' or False.
    ''' </summary>
    Public Property ClientID As Integer? = Nothing

    Public Property HasProformaData As Boolean? = Nothing

    Public Property TaxIRAContributionID As Integer? = Nothing
    Public Property TaxReturnID As Integer? = Nothing
    Public Property InclSpouse_IsNo As Boolean? = Nothing

    'fields 
    Public Property ContributionAmtTextBox_Label As Label
    Public Property ContributionAmtTextBox As MaskedNumericTextBox(Of Decimal)
    Public Property IRATypeIDComboBox_Label As Label
    Public Property IRATypeIDComboBox As ComboBox
    Public Property PriorYearContributionAmtTextBox_Label As Label
    Public Property PriorYearContributionAmtTextBox As MaskedNumericTextBox(Of Decimal)
    Public Property TSJTypeIDComboBox_Label As Label
    Public Property TSJTypeIDComboBox As ComboBox

End Class
End Namespace
