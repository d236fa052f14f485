' Builds every control of a client service fee editor screen and exposes them as properties that a
' consumer reads through IFields. The constructor does all the work. It creates each input with
' its caption, height, format and bounds, and pairs it with a caption label. It tags each labelled
' input and the Save and Delete buttons with one security group. Each input's design permission is
' set to Locked for shown or derived values and to Enabled for values the user enters. Nullable ID
' and amount properties sit beside the controls with no control of their own.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Interfaces

Namespace ClientPrice.Editor
    ''' <summary>
    ''' Every control and label property is filled once the constructor returns.
    ''' HeaderPanelUserInfoLabel is the exception and stays Nothing until something outside this
    ''' class assigns it.
    ''' </summary>
    Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Holds the configuration passed to the constructor, kept read-only so it stays the same
        ''' instance for the object's lifetime.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Order inside the constructor only matters per control. Each control must be assigned to
        ''' its property before its ControlPermissions are set, because those lines go through the
        ''' property.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration

            ' The header title and subtitle get fonts and colours but no security group, unlike
            ' the field labels below. The subtitle has no caption here, so it starts empty.
            HeaderPanelTitleLabel = New Label() With {
            .Font = StyleHelper.GetFont(14.0F),
            .ForeColor = Color.White,
            .Caption = "Client Service Fee"
        }

            HeaderPanelSubTitleLabel = New Label() With {
            .Font = StyleHelper.GetFont(12.0F),
            .ForeColor = Color.Yellow
        }

            ' Cancel is not flagged as a data action and gets no security group, while Save and
            ' Delete get both. DefaultTabStop is False on all three buttons.
            Dim cancelButton = New Button() With {
            .Name = "CancelButton",
            .Caption = "&Close",
            .Height = 29,
            .DefaultTabStop = False
        }
            MainCancelButton = cancelButton

            ' Save and Delete both set IsDataAction = True, and each is placed in the same
            ' security group right after creation.
            Dim btnMainSave = New Button() With {
            .IsDataAction = True,
            .Caption = "&Save",
            .Height = 29,
            .DefaultTabStop = False
        }
            MainSaveButton = btnMainSave

            MainSaveButton.ControlPermissions.SecurityGroup = "Client Service Fees"

            Dim btnMainDelete = New Button() With {
            .IsDataAction = True,
            .Caption = "&Delete",
            .Height = 29,
            .DefaultTabStop = False
        }
            MainDeleteButton = btnMainDelete

            MainDeleteButton.ControlPermissions.SecurityGroup = "Client Service Fees"

            ' Each labelled input below follows the same pattern. Build the control in a local,
            ' assign it to its property, and set its security group and design permission. Then
            ' create its label and put the label in the same group. A caption ending in " *"
            ' appears exactly on the inputs built with IsRequired = True.
            Dim ctlClientFullPriceTextTextBox = New NonMaskedTextBox() With {
            .Name = "ClientFullPriceTextTextBox",
            .Height = 23
        }
            ClientFullPriceTextTextBox = ctlClientFullPriceTextTextBox
            ClientFullPriceTextTextBox.ControlPermissions.SecurityGroup = "Client Service Fees"
            ' Locked marks this total as a display value, in line with the other full-price text
            ' boxes and the previous-year and standard fields.
            ClientFullPriceTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.Locked
            ClientFullPriceTextTextBox_Label = New Label() With {
            .Caption = "Total Fee:"
        }
            ClientFullPriceTextTextBox_Label.ControlPermissions.SecurityGroup = "Client Service Fees"
            ' The ">>" button beside the client box is a data action. The client text box itself
            ' is Locked, and the integer ClientID is a separate property with no control.
            ClientIDSelector_Button = New Button() With {
            .Caption = ">>",
            .IsDataAction = True
        }
            ClientIDSelector_Button.ControlPermissions.SecurityGroup = "Client Service Fees"

            ' Required, yet its design permission is Locked rather than Enabled. Its caption still
            ' carries the required asterisk.
            Dim ctlClientIDSelector = New NonMaskedTextBox With {
            .IsRequired = True,
            .Name = "ClientIDSelector"
        }
            ClientIDSelector = ctlClientIDSelector
            ClientIDSelector.ControlPermissions.SecurityGroup = "Client Service Fees"
            ClientIDSelector.ControlPermissions.DesignPermissionType = PermissionType.Locked
            ClientIDSelector_Label = New Label() With {
            .Caption = "Client: *"
        }
            ClientIDSelector_Label.ControlPermissions.SecurityGroup = "Client Service Fees"

            ' Amounts use the "n2" format, so 1234.5 shows as 1,234.50 under en-US. The upper
            ' bound 100000000000 formats as 100,000,000,000.00, which is 18 characters and fits
            ' within MaxLength 28. MinValue 0 rejects negative fees.
            Dim ctlClientPriceTextBox = New MaskedNumericTextBox(Of Decimal) With {
            .Name = "ClientPriceTextBox",
            .IsRequired = True,
            .MinValue = 0.0D,
            .MaxValue = 100000000000D,
            .MaxLength = 28,
            .FormatString = "n2",
            .Height = 23
        }
            ClientPriceTextBox = ctlClientPriceTextBox
            ClientPriceTextBox.ControlPermissions.SecurityGroup = "Client Service Fees"
            ClientPriceTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            ClientPriceTextBox_Label = New Label() With {
            .Caption = "Client Project Fee: *"
        }
            ClientPriceTextBox_Label.ControlPermissions.SecurityGroup = "Client Service Fees"

            ' The "p1" percent format multiplies by 100 and keeps one decimal, so a stored 0.125
            ' shows as 12.5 percent, with symbol placement depending on culture. No bounds or
            ' IsRequired are set, and the box is Locked.
            Dim ctlClientPricePercentTextBox = New MaskedNumericTextBox(Of Decimal) With {
            .Name = "ClientPricePercentTextBox",
            .FormatString = "p1",
            .Height = 23
        }
            ClientPricePercentTextBox = ctlClientPricePercentTextBox
            ClientPricePercentTextBox.ControlPermissions.SecurityGroup = "Client Service Fees"
            ClientPricePercentTextBox.ControlPermissions.DesignPermissionType = PermissionType.Locked
            ClientPricePercentTextBox_Label = New Label() With {
            .Caption = "Client Fee Discount %:"
        }
            ClientPricePercentTextBox_Label.ControlPermissions.SecurityGroup = "Client Service Fees"

            ' The integer box takes bounds written as Decimal literals, 0 to 2000000000. With
            ' "n0", 1500 shows as 1,500 with no decimals.
            Dim ctlFormQtyTextBox = New MaskedNumericTextBox(Of Integer) With {
            .Name = "FormQtyTextBox",
            .IsRequired = True,
            .MinValue = 0.0D,
            .MaxValue = 2000000000D,
            .MaxLength = 9,
            .FormatString = "n0",
            .Height = 23
        }
            FormQtyTextBox = ctlFormQtyTextBox
            FormQtyTextBox.ControlPermissions.SecurityGroup = "Client Service Fees"
            FormQtyTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            FormQtyTextBox_Label = New Label() With {
            .Caption = "Expected Form Qty: *"
        }
            FormQtyTextBox_Label.ControlPermissions.SecurityGroup = "Client Service Fees"

            ' This label reuses the caption "Total Fee:", as do the current and standard totals.
            ' The label text alone does not tell the three apart.
            Dim ctlPrevYearClientFullPriceTextTextBox = New NonMaskedTextBox() With {
            .Name = "PrevYearClientFullPriceTextTextBox",
            .Height = 23
        }
            PrevYearClientFullPriceTextTextBox = ctlPrevYearClientFullPriceTextTextBox
            PrevYearClientFullPriceTextTextBox.ControlPermissions.SecurityGroup = "Client Service Fees"
            PrevYearClientFullPriceTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.Locked
            PrevYearClientFullPriceTextTextBox_Label = New Label() With {
            .Caption = "Total Fee:"
        }
            PrevYearClientFullPriceTextTextBox_Label.ControlPermissions.SecurityGroup = "Client Service Fees"

            ' Shown as plain text and Locked, unlike the Decimal PrevYearClientPrice property,
            ' which holds the amount with no control attached.
            Dim ctlPrevYearClientPriceTextTextBox = New NonMaskedTextBox() With {
            .Name = "PrevYearClientPriceTextTextBox",
            .Height = 23
        }
            PrevYearClientPriceTextTextBox = ctlPrevYearClientPriceTextTextBox
            PrevYearClientPriceTextTextBox.ControlPermissions.SecurityGroup = "Client Service Fees"
            PrevYearClientPriceTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.Locked
            PrevYearClientPriceTextTextBox_Label = New Label() With {
            .Caption = "Previous Year Project Fee:"
        }
            PrevYearClientPriceTextTextBox_Label.ControlPermissions.SecurityGroup = "Client Service Fees"

            ' The combo boxes are created empty. Nothing here fills their items, so a consumer has
            ' to load them before a required selection can be made.
            Dim ctlProjectComplexityIDComboBox = New ComboBox() With {
            .Name = "ProjectComplexityIDComboBox",
            .IsRequired = True,
            .Height = 23
        }
            ProjectComplexityIDComboBox = ctlProjectComplexityIDComboBox
            ProjectComplexityIDComboBox.ControlPermissions.SecurityGroup = "Client Service Fees"
            ProjectComplexityIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            ProjectComplexityIDComboBox_Label = New Label() With {
            .Caption = "Expected Complexity: *"
        }
            ProjectComplexityIDComboBox_Label.ControlPermissions.SecurityGroup = "Client Service Fees"

            Dim ctlProjectTypeIDComboBox = New ComboBox() With {
            .Name = "ProjectTypeIDComboBox",
            .IsRequired = True,
            .Height = 23
        }
            ProjectTypeIDComboBox = ctlProjectTypeIDComboBox
            ProjectTypeIDComboBox.ControlPermissions.SecurityGroup = "Client Service Fees"
            ProjectTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            ProjectTypeIDComboBox_Label = New Label() With {
            .Caption = "Project Type: *"
        }
            ProjectTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Client Service Fees"

            Dim ctlStandardFullPriceTextTextBox = New NonMaskedTextBox() With {
            .Name = "StandardFullPriceTextTextBox",
            .Height = 23
        }
            StandardFullPriceTextTextBox = ctlStandardFullPriceTextTextBox
            StandardFullPriceTextTextBox.ControlPermissions.SecurityGroup = "Client Service Fees"
            StandardFullPriceTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.Locked
            StandardFullPriceTextTextBox_Label = New Label() With {
            .Caption = "Total Fee:"
        }
            StandardFullPriceTextTextBox_Label.ControlPermissions.SecurityGroup = "Client Service Fees"

            ' Same "n2" format as the client fee but without MinValue, MaxValue, MaxLength or
            ' IsRequired. It is Locked.
            Dim ctlStandardPriceTextBox = New MaskedNumericTextBox(Of Decimal) With {
            .Name = "StandardPriceTextBox",
            .FormatString = "n2",
            .Height = 23
        }
            StandardPriceTextBox = ctlStandardPriceTextBox
            StandardPriceTextBox.ControlPermissions.SecurityGroup = "Client Service Fees"
            StandardPriceTextBox.ControlPermissions.DesignPermissionType = PermissionType.Locked
            StandardPriceTextBox_Label = New Label() With {
            .Caption = "Standard Project Fee:"
        }
            StandardPriceTextBox_Label.ControlPermissions.SecurityGroup = "Client Service Fees"

            ' Tax Year From is required and Tax Year To below is not. The captions follow that,
            ' with an asterisk only on From.
            Dim ctlTaxYearFromComboBox = New ComboBox() With {
            .Name = "TaxYearFromComboBox",
            .IsRequired = True,
            .Height = 23
        }
            TaxYearFromComboBox = ctlTaxYearFromComboBox
            TaxYearFromComboBox.ControlPermissions.SecurityGroup = "Client Service Fees"
            TaxYearFromComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            TaxYearFromComboBox_Label = New Label() With {
            .Caption = "Tax Year From: *"
        }
            TaxYearFromComboBox_Label.ControlPermissions.SecurityGroup = "Client Service Fees"

            Dim ctlTaxYearToComboBox = New ComboBox() With {
            .Name = "TaxYearToComboBox",
            .Height = 23
        }
            TaxYearToComboBox = ctlTaxYearToComboBox
            TaxYearToComboBox.ControlPermissions.SecurityGroup = "Client Service Fees"
            TaxYearToComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            TaxYearToComboBox_Label = New Label() With {
            .Caption = "Tax Year To:"
        }
            TaxYearToComboBox_Label.ControlPermissions.SecurityGroup = "Client Service Fees"

            Dim ctlEngagementLetterIDComboBox = New ComboBox() With {
            .Name = "EngagementLetterIDComboBox",
            .IsRequired = True,
            .Height = 23
        }
            EngagementLetterIDComboBox = ctlEngagementLetterIDComboBox
            EngagementLetterIDComboBox.ControlPermissions.SecurityGroup = "Client Service Fees"
            EngagementLetterIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            EngagementLetterIDComboBox_Label = New Label() With {
            .Caption = "Engagement Letter: *"
        }
            EngagementLetterIDComboBox_Label.ControlPermissions.SecurityGroup = "Client Service Fees"

            ' The currency code is displayed Locked as text. The numeric CurrencyID and
            ' PrevYearCurrencyID are separate nullable properties.
            Dim ctlCurrencyCodeTextBox = New NonMaskedTextBox() With {
            .Name = "CurrencyCodeTextBox",
            .Height = 23
        }
            CurrencyCodeTextBox = ctlCurrencyCodeTextBox
            CurrencyCodeTextBox.ControlPermissions.SecurityGroup = "Client Service Fees"
            CurrencyCodeTextBox.ControlPermissions.DesignPermissionType = PermissionType.Locked
            CurrencyCodeTextBox_Label = New Label() With {
            .Caption = "Currency:"
        }
            CurrencyCodeTextBox_Label.ControlPermissions.SecurityGroup = "Client Service Fees"
        End Sub

        ''' <summary>
        ''' The three header labels are the only members declared with Implements IFields. The
        ''' remaining properties are public on this class alone.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
        ''' <summary>
        ''' AppScreenID is the only nullable ID with a non-Nothing default. Each new instance starts
        ''' with this fixed value, while the other IDs start as Nothing.
        ''' </summary>
        Public Property AppScreenID As Nullable(Of Integer) = 4789
        ''' <summary>
        ''' MainSaveButton Save Button
        ''' </summary>
        Public Property MainSaveButton As Button
        ''' <summary>
        ''' MainCancelButton Cancel Button
        ''' </summary>
        Public Property MainCancelButton As Button
        ''' <summary>
        ''' MainDeleteButton Delete Button
        ''' </summary>
        Public Property MainDeleteButton As Button
        ''' <summary>
        ''' These nullable values have no control and start as Nothing. HasValue therefore tells a
        ''' consumer whether anything has been assigned since construction.
        ''' </summary>
        Public Property ClientPriceID As Integer? = Nothing
        Public Property PrevYearClientPrice As Decimal? = Nothing
        Public Property PrevYearCurrencyID As Integer? = Nothing
        Public Property CalendarYear As Integer? = Nothing
        Public Property CurrencyID As Integer? = Nothing

        Public Property ClientFullPriceTextTextBox_Label As Label
        Public Property ClientFullPriceTextTextBox As NonMaskedTextBox
        Public Property ClientIDSelector_Label As Label
        Public Property ClientIDSelector As NonMaskedTextBox
        Public Property ClientIDSelector_Button As Button
        ''' <summary>
        ''' Declared without an initializer, so like the others it starts as Nothing. It is set
        ''' independently of the text shown in ClientIDSelector.
        ''' </summary>
        Public Property ClientID As Integer?
        Public Property ClientPriceTextBox_Label As Label
        ''' <summary>
        ''' Typed as MaskedNumericTextBox(Of Decimal) to match the constructor. Changing the generic
        ''' argument here would break the assignment from the Decimal local built there.
        ''' </summary>
        Public Property ClientPriceTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property ClientPricePercentTextBox_Label As Label
        Public Property ClientPricePercentTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property FormQtyTextBox_Label As Label
        ''' <summary>
        ''' Integer-typed, unlike the Decimal price boxes. The value read from it is a whole number.
        ''' </summary>
        Public Property FormQtyTextBox As MaskedNumericTextBox(Of Integer)
        Public Property PrevYearClientFullPriceTextTextBox_Label As Label
        Public Property PrevYearClientFullPriceTextTextBox As NonMaskedTextBox
        Public Property PrevYearClientPriceTextTextBox_Label As Label
        Public Property PrevYearClientPriceTextTextBox As NonMaskedTextBox
        Public Property ProjectComplexityIDComboBox_Label As Label
        Public Property ProjectComplexityIDComboBox As ComboBox
        Public Property ProjectTypeIDComboBox_Label As Label
        Public Property ProjectTypeIDComboBox As ComboBox
        Public Property StandardFullPriceTextTextBox_Label As Label
        Public Property StandardFullPriceTextTextBox As NonMaskedTextBox
        Public Property StandardPriceTextBox_Label As Label
        Public Property StandardPriceTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property TaxYearFromComboBox_Label As Label
        Public Property TaxYearFromComboBox As ComboBox
        Public Property TaxYearToComboBox_Label As Label
        ''' <summary>
        ''' Not required, so a consumer reading this combo must allow for no selection.
        ''' </summary>
        Public Property TaxYearToComboBox As ComboBox
        Public Property EngagementLetterIDComboBox_Label As Label
        Public Property EngagementLetterIDComboBox As ComboBox
        Public Property CurrencyCodeTextBox_Label As Label
        ''' <summary>
        ''' The last control built in the constructor. Like the other Locked text boxes, it uses the
        ''' shared security group.
        ''' </summary>
        Public Property CurrencyCodeTextBox As NonMaskedTextBox

    End Class
End Namespace
