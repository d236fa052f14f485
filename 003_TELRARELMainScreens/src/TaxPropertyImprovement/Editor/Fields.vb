' Builds and holds the controls of an editor screen for one improvement on a rental property.
' These are the header labels, the Close, Save and Delete buttons, and the input controls with
' their caption labels. The constructor creates each control with its size, validation limits and
' permission settings, so a form can lay them out and read them through these properties once
' construction is done. The nullable state properties for the record being edited start as
' Nothing. Every input control, field label and data button goes in the same security group, while
' Close is left out of it.
Imports RalnoRo.WinForms.Helpers

Namespace TaxPropertyImprovement.Editor
    ''' <summary>
    ''' Implements IFields only through the three header label properties; every other member is
    ''' reached through the concrete type.
    ''' </summary>
    Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

        Private ReadOnly _cfg As Configuration

#Region " Properties "
#Region " Header Panel Properties "
        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label _
            Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label _
            Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label _
            Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

#End Region

        Public Property AppScreenID As Integer? = 5500
        Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property MainDeleteButton As RalnoRo.WinForms.Controls.Buttons.Button


        ''' <summary>
        ''' These start as Nothing rather than False or 0, so a record that has not been loaded
        ''' stays distinguishable from one whose flag is False or whose ID is zero.
        ''' </summary>
        Public Property HasProformaData As Boolean? = Nothing
        Public Property IsActive As Boolean? = Nothing
        Public Property TaxPropertyID As Integer? = Nothing
        Public Property TaxPropertyImprovementID As Integer? = Nothing


        ''' <summary>
        ''' Required like the improvement type combo box but, unlike it, has no paired caption label
        ''' in this class.
        ''' </summary>
        Public Property CurrencyIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property ImprovementAmtTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property ImprovementAmtTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ImprovementDateDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
        Public Property ImprovementDateDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label

        Public Property ImprovementTypeIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property ImprovementTypeIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        Public Property OtherImprovementTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property OtherImprovementTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        Public Property PropertyShortAddressTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property PropertyShortAddressTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label


#End Region

        Public Sub New(configuration As Configuration)

            _cfg = configuration

            ' The title is fixed white text at size 14. The subtitle below gets a yellow size-12
            ' font but no caption, so it shows nothing until its text is set elsewhere.
            Me.HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With
                {
                    .Font = StyleHelper.GetFont(14, False, False),
                    .ForeColor = Color.White,
                    .Caption = "Rental Property Improvement"
                }

            Me.HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With
                {
                    .Font = StyleHelper.GetFont(12, False, False),
                    .ForeColor = Color.Yellow
                }


            ' Close gets neither IsDataAction nor a security group, the two settings that Save and
            ' Delete both receive.
            MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With
                {
                    .Name = "CancelButton",
                    .Height = 29,
                    .Caption = "&Close",
                    .DefaultTabStop = False
                }

            MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With
                {
                    .IsDataAction = True,
                    .Height = 29,
                    .Caption = "&Save",
                    .DefaultTabStop = False
                }
            ' Save and Delete share the one security group string used for every field below, so
            ' renaming the group means changing each assignment in this constructor.
            MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            MainDeleteButton = New RalnoRo.WinForms.Controls.Buttons.Button With
                {
                    .IsDataAction = True,
                    .Height = 29,
                    .Caption = "&Delete",
                    .DefaultTabStop = False
                }
            MainDeleteButton.ControlPermissions.SecurityGroup = "TDO Submissions"


            Me.CurrencyIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
            .Name = "CurrencyIDComboBox",
            .IsRequired = True,
            .Height = 23
            }
            Me.CurrencyIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' Editable inputs use DesignPermissionType 1, only PropertyShortAddressTextBox uses 2,
            ' and labels set none.
            Me.CurrencyIDComboBox.ControlPermissions.DesignPermissionType = 1

            ' Accepts 0 up to 100,000,000,000 (1e11). FormatString n2 shows two decimals with
            ' group separators, so 1234.5 appears as 1,234.50 under a comma-and-dot culture. The
            ' widest allowed value, 100,000,000,000.00, is 18 characters, inside MaxLength 28.
            Me.ImprovementAmtTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {
                .Name = "ImprovementAmtTextBox",
                .IsRequired = True,
                .MinValue = 0,
                .MaxValue = 100000000000D,
                .MaxLength = 28,
                .FormatString = "n2",
                .Height = 23
            }
            Me.ImprovementAmtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            Me.ImprovementAmtTextBox.ControlPermissions.DesignPermissionType = 1

            ' A trailing asterisk on a caption marks a field built with IsRequired = True; keep
            ' the two in step if either changes.
            Me.ImprovementAmtTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With
            {
                .Caption = "Improvement Amount: *"
            }
            Me.ImprovementAmtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"


            ' The bounds are written as strings. Because both read 01/01, day-first and
            ' month-first readings agree on January 1, giving 1900 through the start of 2050.
            ' Values display as a two-digit day, a short month name and a four-digit year.
            Me.ImprovementDateDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker With {
            .Name = "ImprovementDateDatePicker",
            .IsRequired = True,
            .MinValue = "01/01/1900",
            .MaxValue = "01/01/2050",
            .FormatString = "dd MMM yyyy",
            .Height = 23
            }
            Me.ImprovementDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
            Me.ImprovementDateDatePicker.ControlPermissions.DesignPermissionType = 1


            Me.ImprovementDateDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label With
            {
                .Caption = "Improvement Date: *"
            }
            Me.ImprovementDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"


            Me.ImprovementTypeIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
            .Name = "ImprovementTypeIDComboBox",
            .IsRequired = True,
            .Height = 23
            }
            Me.ImprovementTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            Me.ImprovementTypeIDComboBox.ControlPermissions.DesignPermissionType = 1


            Me.ImprovementTypeIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With
            {
                .Caption = "Improvement Type: *"
            }
            Me.ImprovementTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"


            ' Optional free text capped at 56 characters; it is the only input without IsRequired,
            ' matching its caption with no asterisk.
            Me.OtherImprovementTextTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "OtherImprovementTextTextBox",
            .MaxLength = 56,
            .Height = 23
            }
            Me.OtherImprovementTextTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            Me.OtherImprovementTextTextBox.ControlPermissions.DesignPermissionType = 1


            Me.OtherImprovementTextTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With
            {
                .Caption = "Other Description:"
            }
            Me.OtherImprovementTextTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"


            ' Required, and the one control given DesignPermissionType 2.
            Me.PropertyShortAddressTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "PropertyShortAddressTextBox",
            .IsRequired = True,
            .Height = 23
            }
            Me.PropertyShortAddressTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            Me.PropertyShortAddressTextBox.ControlPermissions.DesignPermissionType = 2


            Me.PropertyShortAddressTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With
            {
                .Caption = "Rental Property: *"
            }
            Me.PropertyShortAddressTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        End Sub

    End Class
End Namespace
