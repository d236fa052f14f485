Option Explicit On

Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers
Imports Telerik.WinControls.UI

Namespace TaxTrip.Editor
Public Class Fields
    Implements IFields

    Private ReadOnly _cfg As Configuration
    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
    Public Property AppScreenID As Integer? = 4889
    Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property MainDeleteButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property ClientID As Integer? = Nothing
    Public Property HasProformaData As Boolean? = Nothing
    Public Property TaxReturnID As Integer? = Nothing
    Public Property TaxTripID As Integer? = Nothing
    Public Property InclSpouse_IsNo As Boolean? = Nothing
    Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
    Public Property VersionNo As Integer? = Nothing
    Public Property ArrivalDateDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property ArrivalDateDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
    Public Property DepartureDateDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property DepartureDateDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
    Public Property TSJTypeIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property TSJTypeIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property WorkingDaysTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property WorkingDaysTextBox As MaskedNumericTextBox(Of Integer)

    Public Sub New(configuration As Configuration)
        _cfg = configuration

        HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Trip Back to US"}
        HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
        MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Height = 29, .DefaultTabStop = False, .Caption = "&Close"}
        MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Height = 29, .DefaultTabStop = False, .Caption = "&Save", .IsDataAction = True}
        MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"
        MainDeleteButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Height = 29, .DefaultTabStop = False, .Caption = "&Delete", .IsDataAction = True}
        MainDeleteButton.ControlPermissions.SecurityGroup = "TDO Submissions"
        ArrivalDateDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker With {.Name = "ArrivalDateDatePicker", .IsRequired = True, .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .FormatString = "dd MMM yyyy", .Height = 23}
        ArrivalDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
        ArrivalDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Enable
        ArrivalDateDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "US Arrival Date: *"}
        ArrivalDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        DepartureDateDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker With {.Name = "DepartureDateDatePicker", .IsRequired = True, .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .FormatString = "dd MMM yyyy", .Height = 23}
        DepartureDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
        DepartureDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Enable
        DepartureDateDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Non-US Landing Date: *"}
        DepartureDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        TSJTypeIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "TSJTypeIDComboBox", .IsRequired = True, .Height = 23}
        TSJTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        TSJTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enable
        TSJTypeIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Trip by: *"}
        TSJTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        WorkingDaysTextBox = New MaskedNumericTextBox(Of Integer) With {.Name = "WorkingDaysTextBox", .IsRequired = True, .MinValue = System.Decimal.Zero, .MaxValue = 2000000000, .MaxLength = 9, .FormatString = "n0", .Height = 23}
        WorkingDaysTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        WorkingDaysTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enable
        WorkingDaysTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Working Days: *"}
        WorkingDaysTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
    End Sub

End Class
End Namespace
