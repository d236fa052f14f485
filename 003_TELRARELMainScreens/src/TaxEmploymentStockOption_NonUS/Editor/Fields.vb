' Creates and sets up, in a single constructor, the controls for an editor screen that holds one
' non-US equity-based compensation entry. These are the header labels, the Close, Save and Delete
' buttons, and a labelled input for each field: compensation type, currency, employer, dates,
' prices and share count. Nothing here places, binds or loads the controls. They are exposed as
' public properties for other code to lay out and fill, and the three header labels can also be
' reached through IFields. Required inputs are paired with captions ending in " *".
Namespace TaxEmploymentStockOption_NonUS.Editor
Public Class Fields

    Implements RalnoRo.WinForms.Interfaces.IFields

    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' The constructor creates the title and subtitle labels but not this one, so it stays Nothing
    ''' until other code assigns it.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
    ''' <summary>
    ''' Starts at 4835 instead of Nothing, unlike the record keys and flags below, so it has a value
    ''' as soon as the object exists.
    ''' </summary>
    Public Property AppScreenID As Integer? = 4835
    Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property MainDeleteButton As RalnoRo.WinForms.Controls.Buttons.Button
    ''' <summary>
    ''' These nullable keys and flags all start as Nothing, which keeps "not yet known" apart from 0
    ''' or False. Nothing in this class sets them, so callers must fill them before reading them.
    ''' </summary>
    Public Property TaxEmploymentStockOptionID As Integer? = Nothing
    Public Property TaxReturnID As Integer? = Nothing
    Public Property IsNotRestrictedStockUnits As Boolean? = Nothing
    Public Property IsOther As Boolean? = Nothing
    Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
    Public Property CompensationTypeIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property CompensationTypeIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property CurrencyIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property CurrencyIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property ExerciseDateDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property ExerciseDateDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
    Public Property ExercisePriceTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property ExercisePriceTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property GrantDateDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property GrantDateDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
    Public Property GrantPriceTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property GrantPriceTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property NoOfSharesTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property NoOfSharesTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property OtherCompensationTypeNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property OtherCompensationTypeNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property VestDateDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property VestDateDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
    Public Property TaxEmployerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property TaxEmployerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

    ''' <summary>
    ''' Assigned once from the constructor argument and read-only after that; the constructor does
    ''' nothing else with it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(configuration As Configuration)
        _cfg = configuration
        HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14),
            .ForeColor = Color.White,
            .Caption = "Non-US Employment Equity-based Compensation"
        }

        ' The subtitle is smaller than the title (size 12 against 14) and has no caption, so it
        ' stays blank until other code sets one.
        HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12),
               .ForeColor = Color.Yellow
        }

        ' Only the Close button is given a Name. It gets neither IsDataAction nor a security
        ' group, which sets it apart from the Save and Delete buttons.
        MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
            .Name = "CancelButton",
            .Height = 29,
            .DefaultTabStop = False,
            .Caption = "&Close"
        }

        ' Save and Delete are flagged IsDataAction and are then limited to the "TDO Submissions"
        ' group. All three buttons share a height of 29 and have DefaultTabStop set to False.
        MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
            .IsDataAction = True,
            .Height = 29,
            .DefaultTabStop = False,
            .Caption = "&Save"
        }

        MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

        MainDeleteButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
            .IsDataAction = True,
            .Height = 29,
            .DefaultTabStop = False,
            .Caption = "&Delete"
        }
        MainDeleteButton.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' Each input follows the same pattern: it is built with a Name that matches its property,
        ' then given the security group and a Variable design permission type. Its label gets only
        ' the group. Nothing here fills the combo box items, so the lists stay empty until other
        ' code loads them.
        CompensationTypeIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {
            .IsRequired = True,
            .Name = "CompensationTypeIDComboBox",
            .Height = 23
        }
        CompensationTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        CompensationTypeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Variable

        ' A trailing " *" in a caption marks a field whose input has IsRequired set to True, so
        ' change the caption and the flag together.
        CompensationTypeIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = "Type of Compensation: *"
        }
        CompensationTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        CurrencyIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {
            .IsRequired = True,
            .Name = "CurrencyIDComboBox",
            .Height = 23
        }
        CurrencyIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        CurrencyIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Variable

        CurrencyIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = "Currency: *"
        }
        CurrencyIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' Exercise date leaves out IsRequired, and its label has no star, unlike the grant and
        ' vest dates. CDate parses the range strings with the current culture. Because the day and
        ' month are both 01, each string reads as 1 January whether the culture puts the day or
        ' the month first.
        ExerciseDateDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker() With {
            .Name = "ExerciseDateDatePicker",
            .MinValue = CDate("01/01/1900"),
            .MaxValue = CDate("01/01/2050"),
            .FormatString = "dd MMM yyyy",
            .Height = 23
        }
        ExerciseDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
        ExerciseDateDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Variable

        ExerciseDateDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = "Exercise Date:"
        }
        ExerciseDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' Prices accept 0 up to 100000000000 (one hundred billion), and MaxLength 28 caps the
        ' characters typed. With "n2" the display is rounded to two decimal places, so 12.347
        ' shows as 12.35.
        ExercisePriceTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {
            .IsRequired = True,
            .Name = "ExercisePriceTextBox",
            .MinValue = 0,
            .MaxValue = 100000000000D,
            .MaxLength = 28,
            .FormatString = "n2",
            .Height = 23
        }

        ExercisePriceTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        ExercisePriceTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Variable

        ExercisePriceTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = "Exercise Price: *"
        }
        ExercisePriceTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' Grant date repeats the exercise date's range and format but is required.
        GrantDateDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker() With {
            .IsRequired = True,
            .Name = "GrantDateDatePicker",
            .MinValue = CDate("01/01/1900"),
            .MaxValue = CDate("01/01/2050"),
            .FormatString = "dd MMM yyyy",
            .Height = 23
        }
        GrantDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
        GrantDateDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Variable

        GrantDateDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = "Grant Date: *"
        }
        GrantDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' Grant price uses the same range, length and format as the exercise price, so the two
        ' fields only stay consistent if they are changed together.
        GrantPriceTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {
            .IsRequired = True,
            .Name = "GrantPriceTextBox",
            .MinValue = 0,
            .MaxValue = 100000000000D,
            .MaxLength = 28,
            .FormatString = "n2",
            .Height = 23
        }
        GrantPriceTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        GrantPriceTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Variable

        GrantPriceTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = "Grant Price: *"
        }
        GrantPriceTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' As a .NET format string, "g" with no precision shows a decimal in full, so 1234 shows as 1234,
        ' unlike the "n2" price fields that show 1,234.00.
        NoOfSharesTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {
            .IsRequired = True,
            .Name = "NoOfSharesTextBox",
            .MinValue = 0,
            .MaxValue = 100000000000D,
            .MaxLength = 28,
            .FormatString = "g",
            .Height = 23
        }
        ' The share count takes the same 0 to one hundred billion range and 28-character limit as
        ' the prices. Only its format string differs.
        NoOfSharesTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        NoOfSharesTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Variable

        NoOfSharesTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = "No of Shares: *"
        }
        NoOfSharesTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' Other description is the only free-text input, and it is one of just two inputs without
        ' IsRequired, the other being the exercise date. MaxLength 250000 and IsMultiLine allow
        ' long text, but Height 23 starts the box one line tall.
        OtherCompensationTypeNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {
            .Name = "OtherCompensationTypeNameTextBox",
            .MaxLength = 250000,
            .IsMultiLine = True,
            .Height = 23
        }
        OtherCompensationTypeNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        OtherCompensationTypeNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Variable


        OtherCompensationTypeNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = "Other Description:"
        }
        OtherCompensationTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' Vest date is required and shares the range and format of the other two dates.
        VestDateDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker() With {
            .IsRequired = True,
            .Name = "VestDateDatePicker",
            .MinValue = CDate("01/01/1900"),
            .MaxValue = CDate("01/01/2050"),
            .FormatString = "dd MMM yyyy",
            .Height = 23
        }
        VestDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
        VestDateDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Variable

        VestDateDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = "Vest Date: *"
        }
        VestDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' Employer is required like the other combo boxes, and its list is also left unfilled
        ' here.
        TaxEmployerIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {
            .IsRequired = True,
            .Name = "TaxEmployerIDComboBox",
            .Height = 23
        }
        TaxEmployerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        TaxEmployerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Variable

        TaxEmployerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = "Employer: *"
        }
        ' Every label in this constructor gets the "TDO Submissions" group, so a new field added
        ' here needs that group on its label, plus the group and the Variable type on its input,
        ' to match the rest.
        TaxEmployerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
    End Sub

End Class
End Namespace
