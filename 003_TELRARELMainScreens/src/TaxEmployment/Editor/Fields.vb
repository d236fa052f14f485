' Builds and holds the controls and record values for the "Non-US Employment Income" editor
' screen, exposing the header labels through IFields. The constructor creates the header labels,
' the Save, Delete and Close buttons, and a caption label and input control for each editable
' value, with their validation limits and security settings. The nullable record values start as
' Nothing, and nothing in this class assigns them, so they stay Nothing until another class sets
' them.
Namespace TaxEmployment.Editor

  Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

#Region " Fields "
    ''' <summary>
    ''' Configuration passed to the constructor; ReadOnly, so it can only be assigned there and
    ''' stays fixed for the life of the instance.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
#End Region

#Region " Interface Properties "

    ' Enable the following for headers
    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' The constructor does not create this label, so it stays Nothing until a caller sets it,
    ''' unlike the title and subtitle labels.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

    ' Enable the following for security
    Public Property AppScreenID As Integer? = 4834

    ''' <summary>
    ''' These buttons are not part of IFields; the constructor creates all three with height 29 and
    ''' DefaultTabStop off.
    ''' </summary>
    Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property MainDeleteButton As RalnoRo.WinForms.Controls.Buttons.Button
#End Region

#Region " Fields "
    ''' <summary>
    ''' Record values, all nullable and Nothing by default; they remain Nothing until set from
    ''' outside this class.
    ''' </summary>
    Public Property ClientID As Integer? = Nothing
    Public Property TaxEmploymentID As Integer? = Nothing
    Public Property TaxReturnID As Integer? = Nothing
    Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
    Public Property TaxReturnTypeID As Integer? = Nothing
    Public Property IsOther As Boolean? = Nothing
#End Region

#Region " Controls "
    ''' <summary>
    ''' Each input has a matching _Label property that holds its caption; they are paired only by
    ''' name, and no link between the two objects is made here.
    ''' </summary>
    Public Property IncomeAmtTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property IncomeAmtTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property OtherIncomeTypeNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property OtherIncomeTypeNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property TaxAmtTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property TaxAmtTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property TaxEmployerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property TaxEmployerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property CurrencyIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property CurrencyIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property IncomeTypeIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property IncomeTypeIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property TaxPeriodIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property TaxPeriodIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
#End Region

    ''' <summary>
    ''' Stores the configuration, then creates every control. Save, Delete, every input and every
    ''' caption label get the security group "TDO Submissions", while the header labels and Close
    ''' get none; only the inputs also get EditAccess as their design permission type.
    ''' </summary>
    Sub New(configuration As Configuration)
      _cfg = configuration

      ' The title has a fixed caption in 14-point white; the subtitle is 12-point yellow and gets
      ' no caption here.
      HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Non-US Employment Income"}
      HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

      ' Close is the only button given a Name; it is not marked IsDataAction and gets no security
      ' group, unlike Save and Delete.
      MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}

      ' Save and Delete are both marked IsDataAction and put in the same security group as the
      ' inputs.
      MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
      MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

      MainDeleteButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Delete", .Height = 29, .DefaultTabStop = False}
      MainDeleteButton.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' Required, and limited to values from 0 through 100000000000 with at most 28 typed
      ' characters. "n2" is the .NET numeric format with group separators and two decimals, so
      ' 1234.5 displays as 1,234.50 under an en-US culture.
      IncomeAmtTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "IncomeAmtTextBox", .IsRequired = True, .MinValue = 0D, .MaxValue = 100000000000D, .MaxLength = 28, .FormatString = "n2", .Height = 23}
      IncomeAmtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      IncomeAmtTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.EditAccess
      ' A trailing asterisk in a caption goes with IsRequired = True on its input; the optional
      ' inputs' captions have none.
      IncomeAmtTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Gross Income: *"}
      IncomeAmtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' Free text of up to 50 characters, not required, so it can be left blank; nothing here ties
      ' it to the IsOther value.
      OtherIncomeTypeNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "OtherIncomeTypeNameTextBox", .MaxLength = 50, .Height = 23}
      OtherIncomeTypeNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      OtherIncomeTypeNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.EditAccess
      OtherIncomeTypeNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Other Income Type:"}
      OtherIncomeTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' Same range, length and format as IncomeAmtTextBox but without IsRequired, which matches
      ' its "(optional)" caption.
      TaxAmtTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "TaxAmtTextBox", .MinValue = 0D, .MaxValue = 100000000000D, .MaxLength = 28, .FormatString = "n2", .Height = 23}
      TaxAmtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      TaxAmtTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.EditAccess
      TaxAmtTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Tax Withheld (optional):"}
      TaxAmtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' All four combo boxes are created empty and required; their item lists are not filled in
      ' this class.
      TaxEmployerIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "TaxEmployerIDComboBox", .IsRequired = True, .Height = 23}
      TaxEmployerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      TaxEmployerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.EditAccess
      TaxEmployerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Employer: *"}
      TaxEmployerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      CurrencyIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "CurrencyIDComboBox", .IsRequired = True, .Height = 23}
      CurrencyIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      CurrencyIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.EditAccess
      CurrencyIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Currency: *"}
      CurrencyIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      IncomeTypeIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "IncomeTypeIDComboBox", .IsRequired = True, .Height = 23}
      IncomeTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      IncomeTypeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.EditAccess
      IncomeTypeIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Income Type: *"}
      IncomeTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      TaxPeriodIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "TaxPeriodIDComboBox", .IsRequired = True, .Height = 23}
      TaxPeriodIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      TaxPeriodIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.EditAccess
      TaxPeriodIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Tax Period: *"}
      TaxPeriodIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
    End Sub
  End Class

End Namespace
