Option Explicit On
Option Infer On
Option Strict On

Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces

Namespace TaxPFICSale.Editor
    Public Class Fields

        Implements IFields

        Private ReadOnly _cfg As Configuration

        Public Property HeaderPanelTitleLabel As Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
        Public Property AppScreenID As Integer? = 5004
        Public Property MainSaveButton As Buttons.Button
        Public Property MainCancelButton As Buttons.Button
        Public Property MainDeleteButton As Buttons.Button
        Public Property TaxPFICID As Integer? = Nothing
        Public Property TaxPFICSaleID As Integer? = Nothing
        Public Property MarkToMarket_IsNo As Boolean? = Nothing
        Public Property MarkToMarket_IsNotNo As Boolean? = Nothing
        Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
        Public Property PurchaseValueTextBox_Label As Labels.Label
        Public Property PurchaseValueTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property SaleDateDatePicker_Label As Labels.Label
        Public Property SaleDateDatePicker As DateTimePickers.DatePicker
        Public Property SaleNoOfUnitsTextBox_Label As Labels.Label
        Public Property SaleNoOfUnitsTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property SaleValueTextBox_Label As Labels.Label
        Public Property SaleValueTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property SoldInFullYNAnswerIDComboBox_Label As Labels.Label
        Public Property SoldInFullYNAnswerIDComboBox As ComboBoxes.ComboBox
        Public Property TaxPFICFullNameTextBox_Label As Labels.Label
        Public Property TaxPFICFullNameTextBox As TextBoxes.NonMaskedTextBox

        Public Sub New(configuration As Configuration)

            _cfg = configuration

            HeaderPanelTitleLabel = New Labels.Label With
                {
                    .Font = StyleHelper.GetFont(14, False, False),
                    .ForeColor = Drawing.Color.White,
                    .Caption = "Passive Foreign Investment Sales"
                }

            HeaderPanelSubTitleLabel = New Labels.Label With
                {
                    .Font = StyleHelper.GetFont(12, False, False),
                    .ForeColor = Drawing.Color.Yellow
                }

            MainCancelButton = New Buttons.Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}

            MainSaveButton = New Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            With MainSaveButton.ControlPermissions
                .SecurityGroup = "TDO Submissions"
            End With

            MainDeleteButton = New Buttons.Button With {.IsDataAction = True, .Caption = "&Delete", .Height = 29, .DefaultTabStop = False}
            With MainDeleteButton.ControlPermissions
                .SecurityGroup = "TDO Submissions"
            End With

            PurchaseValueTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal) With
                {
                    .Name = "PurchaseValueTextBox",
                    .MinValue = 0D,
                    .MaxValue = 100000000000D,
                    .MaxLength = 28,
                    .FormatString = "n2",
                    .Height = 23
                }
            With PurchaseValueTextBox.ControlPermissions
                .SecurityGroup = "TDO Submissions"
                .DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Optional
            End With
            PurchaseValueTextBox_Label = New Labels.Label With {.Caption = "Purchased Units Value:"}
            PurchaseValueTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            SaleDateDatePicker = New DateTimePickers.DatePicker With {.Name = "SaleDateDatePicker", .IsRequired = True, .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .FormatString = "dd MMM yyyy", .Height = 23}
            With SaleDateDatePicker.ControlPermissions
                .SecurityGroup = "TDO Submissions"
                .DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Optional
            End With
            SaleDateDatePicker_Label = New Labels.Label With {.Caption = "Date Units Sold: *"}
            SaleDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            SaleNoOfUnitsTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal) With
                {
                    .Name = "SaleNoOfUnitsTextBox",
                    .IsRequired = True,
                    .MinValue = 0D,
                    .MaxValue = 100000000000D,
                    .MaxLength = 28,
                    .FormatString = "g",
                    .Height = 23
                }
            With SaleNoOfUnitsTextBox.ControlPermissions
                .SecurityGroup = "TDO Submissions"
                .DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Optional
            End With
            SaleNoOfUnitsTextBox_Label = New Labels.Label With {.Caption = "Units Sold: *"}
            SaleNoOfUnitsTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            SaleValueTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal) With
                {
                    .Name = "SaleValueTextBox",
                    .IsRequired = True,
                    .MinValue = 0D,
                    .MaxValue = 100000000000D,
                    .MaxLength = 28,
                    .FormatString = "n2",
                    .Height = 23
                }
            With SaleValueTextBox.ControlPermissions
                .SecurityGroup = "TDO Submissions"
                .DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Optional
            End With
            SaleValueTextBox_Label = New Labels.Label With {.Caption = "Sold Units Value: *"}
            SaleValueTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            SoldInFullYNAnswerIDComboBox = New ComboBoxes.ComboBox With {.Name = "SoldInFullYNAnswerIDComboBox", .IsRequired = True, .Height = 23}
            With SoldInFullYNAnswerIDComboBox.ControlPermissions
                .SecurityGroup = "TDO Submissions"
                .DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Optional
            End With
            SoldInFullYNAnswerIDComboBox_Label = New Labels.Label With {.Caption = "Entire Account Sold?: *"}
            SoldInFullYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            TaxPFICFullNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "TaxPFICFullNameTextBox", .Height = 23}
            With TaxPFICFullNameTextBox.ControlPermissions
                .SecurityGroup = "TDO Submissions"
                .DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
            End With
            TaxPFICFullNameTextBox_Label = New Labels.Label With {.Caption = "PFIC:"}
            TaxPFICFullNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        End Sub

    End Class


End Namespace
