' Creates and holds the controls and key values for the property rental period editor. The
' constructor builds the header labels, the Close, Save and Delete buttons, the start and end date
' pickers and a property address box, and gives each its caption, limits and security group. The
' three nullable IDs have no control. DataBinder fills the IDs and the controls from the cached
' row or the spawn parameters. Main_Save sends the IDs and both dates back to the data layer; the
' address box is shown but is not saved.
Option Explicit On
Option Strict On

Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security

Namespace TaxCapitalGainPropertyRentalPeriod.Editor

''' <summary>
''' Implements IFields, which is why the three header label properties carry Implements clauses.
''' </summary>
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

    Private ReadOnly _cfg As Configuration

    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel

    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' The constructor creates the title and subtitle labels but not this one, so it stays Nothing
    ''' until other code assigns it.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
    Public Property AppScreenID As Integer? = 5501
    Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property MainDeleteButton As RalnoRo.WinForms.Controls.Buttons.Button
    ' ---REF:FIELDS_FOR_FLD_TAXCAPITALGAINPROPERTY_ID_BINDING
    Public Property TaxCapitalGainPropertyID As Integer? = Nothing
    ' ---REF:FIELDS_FOR_FLD_TAXCAPITALGAINPROPERTYRENTALPERIOD_ID_BINDING
    Public Property TaxCapitalGainPropertyRentalPeriodID As Integer? = Nothing
    ' ---REF:FIELDS_FOR_FLD_TAXRETURN_ID_BINDING
    Public Property TaxReturnID As Integer? = Nothing
    ' ---REF:FIELDS_FOR_FLD_ENDDATE_BINDING
    Public Property EndDateDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' Required, and limited to 1 Jan 1900 through 1 Jan 2050. Both bounds use 01 for day and
    ''' month, so CDate gives the same date under either day-month order. DataBinder loads its Value
    ''' from ENDDATE and copies that into InitialValue in SetControlInitialValues.
    ''' </summary>
    Public Property EndDateDatePicker As DateTimePickers.DatePicker
    ' ---REF:FIELDS_FOR_FLD_PROPERTYSHORTADDRESS_BINDING
    Public Property PropertyShortAddressTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' DataBinder fills this from the stored row, or from the parent property list for a new
    ''' period. Main_Save does not pass it to the data layer.
    ''' </summary>
    Public Property PropertyShortAddressTextBox As NonMaskedTextBox
    ' ---REF:FIELDS_FOR_FLD_STARTDATE_BINDING
    Public Property StartDateDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' Uses the same required flag, date range and dd MMM yyyy format as the end date picker, and
    ''' is saved alongside it.
    ''' </summary>
    Public Property StartDateDatePicker As DateTimePickers.DatePicker

    Public Sub New(configuration As Configuration)

        _cfg = configuration

        ' Assign Default Labels to Form (If they do not exist already)
        HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Real Property Rental Period"}
        ' No Caption is given, so the subtitle is blank until it is set elsewhere.
        HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}


        ' Define Controls First with Security Settings - Then further down the Initialization (populate AutocompleteOptions etc) is done
        MainCancelButton = New Buttons.Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        ' Save and Delete are flagged as data actions and use the same security group as the
        ' fields; Close has neither setting.
        MainSaveButton = New Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"
        MainDeleteButton = New Buttons.Button With {.IsDataAction = True, .Caption = "&Delete", .Height = 29, .DefaultTabStop = False}
        MainDeleteButton.ControlPermissions.SecurityGroup = "TDO Submissions"
        ' ---REF:FIELDS_FOR_FLD_ENDDate_Define_Controls
        EndDateDatePicker = New DateTimePickers.DatePicker With {.Name = "EndDateDatePicker", .IsRequired = True, .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .FormatString = "dd MMM yyyy", .Height = 23}
        EndDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions" ' ---REF:REFDATA_SECURITY_GROUP
        ' Normal design permission leaves the date editable, unlike the ReadOnly address box
        ' below.
        EndDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Normal ' ---REF:DESIGN_PERMISSION_TYPE_NORMAL
        EndDateDatePicker_Label = New Labels.Label With {.Caption = "Rental End Date: *"}
        EndDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions" ' ---REF:REFDATA_SECURITY_GROUP
        ' ---REF:FIELDS_FOR_FLD_PROPERTYSHORTADDRESS_Define_Controls
        PropertyShortAddressTextBox = New NonMaskedTextBox With {.Name = "PropertyShortAddressTextBox", .IsRequired = True, .Height = 23}
        PropertyShortAddressTextBox.ControlPermissions.SecurityGroup = "TDO Submissions" ' ---REF:REFDATA_SECURITY_GROUP
        ' ReadOnly at design level: the user only views the address, which DataBinder supplies.
        PropertyShortAddressTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly ' ---REF:DESIGN_PERMISSION_TYPE_READONLY
        ' The trailing asterisk in each field caption matches IsRequired = True on that field's
        ' control.
        PropertyShortAddressTextBox_Label = New Labels.Label With {.Caption = "Real Property Capital Gain: *"}
        PropertyShortAddressTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions" ' ---REF:REFDATA_SECURITY_GROUP
        ' ---REF:FIELDS_FOR_FLD_STARTDate_Define_Controls
        StartDateDatePicker = New DateTimePickers.DatePicker With {.Name = "StartDateDatePicker", .IsRequired = True, .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .FormatString = "dd MMM yyyy", .Height = 23}
        StartDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions" ' ---REF:REFDATA_SECURITY_GROUP
        StartDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Normal ' ---REF:DESIGN_PERMISSION_TYPE_NORMAL
        StartDateDatePicker_Label = New Labels.Label With {.Caption = "Rental Start Date: *"}
        StartDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions" ' ---REF:REFDATA_SECURITY_GROUP

    End Sub

End Class
End Namespace
