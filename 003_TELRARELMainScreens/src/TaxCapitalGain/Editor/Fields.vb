' Builds, in one constructor, the header labels, the Close, Save and Delete buttons, and an input
' control with a caption label for each capital-gain field of an editor screen, then exposes them
' as properties for the screen code to place and bind. Every field input and its caption, and the
' Save and Delete buttons, are put in the "TDO Submissions" security group, and each field input
' also gets Edit as its design permission type. The nullable record keys and flags start as
' Nothing and are left for the caller to fill. The Configuration passed in is kept in _cfg.
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.ConfigurationClasses
Imports TELRAREL.Main.Screens.TaxCapitalGain.Common

Namespace TaxCapitalGain.Editor
Public Class Fields
Implements IFields

    ''' <summary>
    ''' Set once in the constructor and never reassigned, since it is ReadOnly.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#Region " Component Subs "

    Public Property HeaderPanelTitleLabel As Labels.Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Labels.Label Implements IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' Not created by the constructor, so it is Nothing until something else assigns it.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As Labels.Label Implements IFields.HeaderPanelUserInfoLabel
    ''' <summary>
    ''' Defaults to 4886, but it is nullable and settable, so a caller may replace or clear it.
    ''' </summary>
    Public Property AppScreenID As Integer? = 4886
    Public Property MainSaveButton As Buttons.Button
    Public Property MainCancelButton As Buttons.Button
    Public Property MainDeleteButton As Buttons.Button

#End Region

    Public Sub New(configuration As Configuration)
        _cfg = configuration

        HeaderPanelTitleLabel = New Labels.Label With {
            .Font = StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White,
            .Caption = "Non-US Capital Gain (Non-Property)"
        }

        HeaderPanelSubTitleLabel = New Labels.Label With {
            .Font = StyleHelper.GetFont(12, False, False),
            .ForeColor = Color.Yellow
        }

        ' Close is the only button that is neither flagged IsDataAction nor given a security
        ' group, unlike Save and Delete below.
        MainCancelButton = New Buttons.Button With {
            .Name = "CancelButton",
            .Height = 29,
            .DefaultTabStop = False,
            .Caption = "&Close"
        }

        MainSaveButton = New Buttons.Button With {
            .IsDataAction = True,
            .Height = 29,
            .DefaultTabStop = False,
            .Caption = "&Save"
        }

        MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

        MainDeleteButton = New Buttons.Button With {
            .IsDataAction = True,
            .Height = 29,
            .DefaultTabStop = False,
            .Caption = "&Delete"
        }

        MainDeleteButton.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' The three combo boxes are created here with no items, so their lists must be filled
        ' elsewhere before the user can pick a value.
        CountryIDComboBox = New ComboBoxes.ComboBox With {
            .Name = "CountryIDComboBox",
            .IsRequired = True,
            .Height = 23
        }

        CountryIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        CountryIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit

        ' Each caption ending in "*" goes with a control whose IsRequired is True, so the marker
        ' and the flag must be changed together. Labels get only a security group, not Edit,
        ' because they take no input.
        CountryIDComboBox_Label = New Labels.Label With {
            .Caption = "Country: *"
        }

        CountryIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        CurrencyIDComboBox = New ComboBoxes.ComboBox With {
            .Name = "CurrencyIDComboBox",
            .IsRequired = True,
            .Height = 23
        }

        CurrencyIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        CurrencyIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit

        CurrencyIDComboBox_Label = New Labels.Label With {
            .Caption = "Currency: *"
        }

        CurrencyIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' Both bounds use day 01 and month 01, so CDate gives 1 January whether the current
        ' culture reads dates day-first or month-first. The format "dd MMM yyyy" shows 5 March
        ' 2021 as "05 Mar 2021" under an English culture.
        PurchaseDateDatePicker = New DateTimePickers.DatePicker With {
            .Name = "PurchaseDateDatePicker",
            .IsRequired = True,
            .MinValue = CDate("01/01/1900"),
            .MaxValue = CDate("01/01/2050"),
            .FormatString = "dd MMM yyyy",
            .Height = 23
        }

        PurchaseDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
        PurchaseDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Edit

        PurchaseDateDatePicker_Label = New Labels.Label With {
            .Caption = "Purchase Date: *"
        }

        PurchaseDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' The range is 0 to 100,000,000,000, so negative amounts are outside it. The .NET format
        ' "n2" shows 1234.5 as "1,234.50" under an English culture. MaxLength 28 allows more
        ' characters than that largest value needs, even with group separators and decimals.
        PurchasePriceTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal) With {
            .Name = "PurchasePriceTextBox",
            .IsRequired = True,
            .MinValue = 0D,
            .MaxValue = 100000000000D,
            .MaxLength = 28,
            .FormatString = "n2",
            .Height = 23
        }

        PurchasePriceTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        PurchasePriceTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit

        PurchasePriceTextBox_Label = New Labels.Label With {
            .Caption = "Total Purchase Price: *"
        }

        PurchasePriceTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' Uses the same date bounds and format as the purchase date, so the two dates display
        ' alike. Nothing here checks that the sale date comes after the purchase date.
        SaleDateDatePicker = New DateTimePickers.DatePicker With {
            .Name = "SaleDateDatePicker",
            .IsRequired = True,
            .MinValue = CDate("01/01/1900"),
            .MaxValue = CDate("01/01/2050"),
            .FormatString = "dd MMM yyyy",
            .Height = 23
        }

        SaleDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
        SaleDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Edit

        SaleDateDatePicker_Label = New Labels.Label With {
            .Caption = "Sale Date: *"
        }

        SaleDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' Uses the same range, length and "n2" format as the purchase price, so both totals
        ' display alike.
        SalePriceTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal) With {
            .Name = "SalePriceTextBox",
            .IsRequired = True,
            .MinValue = 0D,
            .MaxValue = 100000000000D,
            .MaxLength = 28,
            .FormatString = "n2",
            .Height = 23
        }

        SalePriceTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        SalePriceTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit

        SalePriceTextBox_Label = New Labels.Label With {
            .Caption = "Total Sale Price: *"
        }

        SalePriceTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' A plain text box limited to 100 characters, with no numeric range or format.
        ShareNameTextBox = New TextBoxes.NonMaskedTextBox With {
            .Name = "ShareNameTextBox",
            .IsRequired = True,
            .MaxLength = 100,
            .Height = 23
        }

        ShareNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        ShareNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit

        ShareNameTextBox_Label = New Labels.Label With {
            .Caption = "Stock Name: *"
        }

        ShareNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' Shares the price range but uses the .NET general format "g", which adds no group
        ' separators and does not force two decimals.
        ShareQtyTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal) With {
            .Name = "ShareQtyTextBox",
            .IsRequired = True,
            .MinValue = 0D,
            .MaxValue = 100000000000D,
            .MaxLength = 28,
            .FormatString = "g",
            .Height = 23
        }

        ShareQtyTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        ShareQtyTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit

        ShareQtyTextBox_Label = New Labels.Label With {
            .Caption = "No of Stocks: *"
        }

        ShareQtyTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' Its caption says it picks who receives the capital gain. Like the other combo boxes, it
        ' is required and starts empty.
        TSJTypeIDComboBox = New ComboBoxes.ComboBox With {
            .Name = "TSJTypeIDComboBox",
            .IsRequired = True,
            .Height = 23
        }

        TSJTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        TSJTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit

        TSJTypeIDComboBox_Label = New Labels.Label With {
            .Caption = "Capital Gain Recipient: *"
        }

        TSJTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

    End Sub

#Region "Detail Component Subs"

    ''' <summary>
    ''' Not created by the constructor, so it stays Nothing unless assigned elsewhere.
    ''' </summary>
    Public Property DetailsPanelTitleLabel As Labels.Label

    ''' <summary>
    ''' These keys and flags are nullable and start as Nothing, so code that reads them must treat
    ''' Nothing as "not set". Nothing in this class assigns them.
    ''' </summary>
    Public Property ClientID As Integer? = Nothing
    Public Property TaxCapitalGainID As Integer? = Nothing
    Public Property TaxReturnID As Integer? = Nothing
    Public Property InclSpouse_IsNo As Boolean? = Nothing
    Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
    Public Property VersionNo As Integer? = Nothing


    ''' <summary>
    ''' Each field is a caption and input pair. The constructor creates both members of every pair,
    ''' so none of these are Nothing after construction.
    ''' </summary>
    Public Property CountryIDComboBox_Label As Labels.Label
    Public Property CountryIDComboBox As ComboBoxes.ComboBox

    Public Property CurrencyIDComboBox_Label As Labels.Label
    Public Property CurrencyIDComboBox As ComboBoxes.ComboBox

    Public Property PurchaseDateDatePicker_Label As Labels.Label
    Public Property PurchaseDateDatePicker As DateTimePickers.DatePicker

    Public Property PurchasePriceTextBox_Label As Labels.Label
    Public Property PurchasePriceTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal)

    Public Property SaleDateDatePicker_Label As Labels.Label
    Public Property SaleDateDatePicker As DateTimePickers.DatePicker

    Public Property SalePriceTextBox_Label As Labels.Label
    Public Property SalePriceTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal)

    Public Property ShareNameTextBox_Label As Labels.Label
    Public Property ShareNameTextBox As TextBoxes.NonMaskedTextBox

    Public Property ShareQtyTextBox_Label As Labels.Label
    Public Property ShareQtyTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal)

    Public Property TSJTypeIDComboBox_Label As Labels.Label
    Public Property TSJTypeIDComboBox As ComboBoxes.ComboBox

#End Region

End Class
End Namespace
