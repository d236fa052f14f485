' Builds the controls for an editor screen that records US employment equity compensation, and
' exposes them as properties so a host form can place and bind them. The constructor creates the
' header labels, three action buttons, and one input control with a caption label for each data
' field. Every field control and label is tied to the "TDO Submissions" security group, and the
' inputs also get a design permission of NoAccess. Alongside the controls, the class carries
' nullable record keys and flags that stay Nothing until a caller sets them. Read the control
' properties only after construction, because before that they are Nothing.
Option Strict Off
Option Explicit On


Namespace TaxEmploymentStockOption_US.Editor
    Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Holds the configuration passed to the constructor; this field cannot be reassigned after
        ''' construction.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Creates every control in the same order each time; the Dim names are local aliases only,
        ''' and the properties keep the single references.
        ''' </summary>
        Public Sub New(configuration As Configuration)

            _cfg = configuration

            ' Only the title gets fixed text here (size 14, white); the subtitle has a font and a
            ' yellow colour but no caption, so it stays blank unless a caller sets one.
            Me.HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "US Employment Equity-based Compensation"}
            Me.HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

            ' Close is the only button given a Name; it has no security group and is not marked as
            ' a data action, unlike Save and Delete.
            Dim button0 As New RalnoRo.WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
            Me.MainCancelButton = button0

            ' Save and Delete are flagged IsDataAction and gated by the security group, so
            ' permissions can hide or disable them while Close stays usable.
            Dim button1 As New RalnoRo.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            Me.MainSaveButton = button1
            Me.MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            Dim button2 As New RalnoRo.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Delete", .Height = 29, .DefaultTabStop = False}
            Me.MainDeleteButton = button2
            Me.MainDeleteButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Required, but no items are added here, so the list is empty until something outside
            ' this constructor supplies them.
            Dim combobox4 As New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "CompensationTypeIDComboBox", .IsRequired = True, .Height = 23}
            Me.CompensationTypeIDComboBox = combobox4
            Me.CompensationTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' Input controls get DesignPermissionType NoAccess while their labels get only the
            ' security group, so access rules can differ between a field and its caption.
            Me.CompensationTypeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.NoAccess
            Me.CompensationTypeIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Type of Compensation: *"}
            Me.CompensationTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            Dim nonMaskedTextBox6 As New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "EmployerNameTextBox", .IsRequired = True, .MaxLength = 100, .Height = 23}
            Me.EmployerNameTextBox = nonMaskedTextBox6
            Me.EmployerNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            Me.EmployerNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.NoAccess
            Me.EmployerNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Employer Name: *"}
            Me.EmployerNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Not required, so it has no asterisk in its label; CDate parses both bounds with the
            ' current culture, and "01/01/1900" and "01/01/2050" read the same as day/month or
            ' month/day.
            Dim datePicker7 As New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker With {.Name = "ExerciseDateDatePicker", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .FormatString = "dd MMM yyyy", .Height = 23}
            Me.ExerciseDateDatePicker = datePicker7
            Me.ExerciseDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
            Me.ExerciseDateDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.NoAccess
            Me.ExerciseDateDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Exercise Date:"}
            Me.ExerciseDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Allows 0 to 100,000,000,000 and up to 28 typed characters; "n2" shows group
            ' separators and two decimals, so 1234.5 shows as "1,234.50" under an en-US culture.
            Dim maskedNumericTextBox8 As New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "ExercisePriceTextBox", .IsRequired = True, .MinValue = CType(0, Decimal), .MaxValue = CType(100000000000, Decimal), .MaxLength = 28, .FormatString = "n2", .Height = 23}
            Me.ExercisePriceTextBox = maskedNumericTextBox8
            Me.ExercisePriceTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            Me.ExercisePriceTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.NoAccess
            Me.ExercisePriceTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Exercise Price: *"}
            Me.ExercisePriceTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Required, unlike the exercise date, and it uses the same 1900 to 2050 range and "dd
            ' MMM yyyy" display, e.g. "05 Mar 2021".
            Dim datePicker9 As New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker With {.Name = "GrantDateDatePicker", .IsRequired = True, .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .FormatString = "dd MMM yyyy", .Height = 23}
            Me.GrantDateDatePicker = datePicker9
            Me.GrantDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
            Me.GrantDateDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.NoAccess
            Me.GrantDateDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Grant Date: *"}
            Me.GrantDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Same limits and "n2" format as the exercise price; both prices are required and
            ' neither may go below zero.
            Dim maskedNumericTextBox10 As New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "GrantPriceTextBox", .IsRequired = True, .MinValue = CType(0, Decimal), .MaxValue = CType(100000000000, Decimal), .MaxLength = 28, .FormatString = "n2", .Height = 23}
            Me.GrantPriceTextBox = maskedNumericTextBox10
            Me.GrantPriceTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            Me.GrantPriceTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.NoAccess
            Me.GrantPriceTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Grant Price: *"}
            Me.GrantPriceTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Shares have the same 0 to 100,000,000,000 limits as the prices but use "g" instead
            ' of "n2".
            Dim maskedNumericTextBox12 As New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "NoOfSharesTextBox", .IsRequired = True, .MinValue = CType(0, Decimal), .MaxValue = CType(100000000000, Decimal), .MaxLength = 28, .FormatString = "g", .Height = 23}
            Me.NoOfSharesTextBox = maskedNumericTextBox12
            Me.NoOfSharesTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            Me.NoOfSharesTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.NoAccess
            Me.NoOfSharesTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "No of Shares: *"}
            Me.NoOfSharesTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Optional, multi-line, and accepts up to 250,000 characters, yet it keeps the same
            ' 23-pixel starting height as the single-line boxes.
            Dim nonMaskedTextBox14 As New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "OtherCompensationTypeNameTextBox", .MaxLength = 250000, .IsMultiLine = True, .Height = 23}
            Me.OtherCompensationTypeNameTextBox = nonMaskedTextBox14
            Me.OtherCompensationTypeNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            Me.OtherCompensationTypeNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.NoAccess
            Me.OtherCompensationTypeNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Other Description:"}
            Me.OtherCompensationTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Required, and it shares the 1900 to 2050 range of the other date pickers; no
            ' ordering between grant, vest and exercise dates is enforced here.
            Dim datePicker15 As New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker With {.Name = "VestDateDatePicker", .IsRequired = True, .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .FormatString = "dd MMM yyyy", .Height = 23}
            Me.VestDateDatePicker = datePicker15
            Me.VestDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
            Me.VestDateDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.NoAccess
            Me.VestDateDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Vest Date: *"}
            Me.VestDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        End Sub

        ''' <summary>
        ''' The three header labels are the only members bound to IFields; the buttons and field
        ''' controls are plain public properties.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel

        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel

        ''' <summary>
        ''' The constructor never assigns this label, so it is Nothing unless a caller sets it.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' Nullable screen identifier that defaults to 4900 and can be overridden or cleared by a
        ''' caller.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4900

        Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button

        Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

        Public Property MainDeleteButton As RalnoRo.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' Record keys start as Nothing, meaning not set, and nothing in this class fills them.
        ''' </summary>
        Public Property TaxEmploymentStockOptionID As Integer? = Nothing

        Public Property TaxReturnID As Integer? = Nothing

        ''' <summary>
        ''' Tri-state flags: Nothing stands apart from False until a caller assigns a value.
        ''' </summary>
        Public Property IsNotRestrictedStockUnits As Boolean? = Nothing

        Public Property IsOther As Boolean? = Nothing

        ''' <summary>
        ''' Defaults to Nothing like the other flags; this class never reads it and sets no control
        ''' state from it.
        ''' </summary>
        Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing

        ''' <summary>
        ''' Each field is a pair of label and control; labels that end in " *" match exactly the
        ''' controls created with IsRequired = True.
        ''' </summary>
        Public Property CompensationTypeIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        Public Property CompensationTypeIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

        Public Property EmployerNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        Public Property EmployerNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

        ''' <summary>
        ''' Both exercise properties come from constructor locals, so replacing one here does not
        ''' touch the matching label.
        ''' </summary>
        Public Property ExerciseDateDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label

        Public Property ExerciseDateDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker

        Public Property ExercisePriceTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        Public Property ExercisePriceTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)

        Public Property GrantDateDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label

        Public Property GrantDateDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker

        Public Property GrantPriceTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        Public Property GrantPriceTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)

        ''' <summary>
        ''' Holds the shares box, which uses the "g" format instead of "n2", so 1500 displays
        ''' without a thousands separator or forced decimals.
        ''' </summary>
        Public Property NoOfSharesTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        Public Property NoOfSharesTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)

        Public Property OtherCompensationTypeNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        Public Property OtherCompensationTypeNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Public Property VestDateDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' Last of the paired fields; like the others, it is Nothing until the constructor has run.
        ''' </summary>
        Public Property VestDateDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker

    End Class
End Namespace
