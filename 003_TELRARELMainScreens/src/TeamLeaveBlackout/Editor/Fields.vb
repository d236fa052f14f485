' Holds the editor's controls and record key as properties, and creates and styles each control in
' the constructor. The Controller attaches business-logic handlers to the buttons and date
' pickers. The DataBinder uses TeamLeaveBlackoutID and the pickers' values when it loads, saves
' and deletes. Save, Delete, both date pickers and both of their labels share one security group.
' The header labels and Close are given none.
Option Explicit On
Option Strict On
Option Infer On

Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common.Screens
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security

Namespace TeamLeaveBlackout.Editor

#Region "Fields Class"

Public Class Fields

    Implements IFields

#Region "Private Member Vars"

    Private ReadOnly _cfg As Configuration

#End Region

#Region "Public Properties - Header Panel"

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

#End Region

#Region "Public Properties - App Screen"

    Public Property AppScreenID As Integer? = 4740

#End Region

#Region "Public Properties - Main Form"
    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button
    Public Property MainDeleteButton As Button
#End Region

#Region "Public Properties - Main Panel"

    ''' <summary>
    ''' Nothing means a new record is being added. The DataBinder loads from the database only when
    ''' this has a value, and after a successful save it replaces this with the key that comes back.
    ''' </summary>
    Public Property TeamLeaveBlackoutID As Integer? = Nothing

    Public Property FromDateDatePicker_Label As Label
    Public Property FromDateDatePicker As DatePicker
    Public Property ToDateDatePicker_Label As Label
    Public Property ToDateDatePicker As DatePicker

#End Region

#Region "Public Sub New"

    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration

        HeaderPanelTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White,
            .Caption = "Team Leave Blackout"
        }

        HeaderPanelSubTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(12, False, False),
            .ForeColor = Color.Yellow
        }

        ' Unlike Save and Delete, Close is not marked IsDataAction and is given no security group.
        MainCancelButton = New Button With {
            .Name = "CancelButton",
            .Caption = "&Close",
            .Height = 29,
            .DefaultTabStop = False
        }

        MainSaveButton = New Button With {
            .IsDataAction = True,
            .Caption = "&Save",
            .Height = 29,
            .DefaultTabStop = False
        }

        MainSaveButton.ControlPermissions.SecurityGroup = "User Data Admin"

        MainDeleteButton = New Button With {
            .IsDataAction = True,
            .Caption = "&Delete",
            .Height = 29,
            .DefaultTabStop = False
        }

        MainDeleteButton.ControlPermissions.SecurityGroup = "User Data Admin"

        ' The date is required and must fall between 1900 and 2050. Both limit strings use day 01
        ' and month 01, so CDate reads them as the same dates whichever day/month order the
        ' culture uses.
        FromDateDatePicker = New DatePicker With {
            .Name = "FromDateDatePicker",
            .IsRequired = True,
            .MinValue = CDate("01/01/1900"),
            .MaxValue = CDate("01/01/2050"),
            .FormatString = "dd MMM yyyy",
            .Height = 23
        }

        FromDateDatePicker.ControlPermissions.SecurityGroup = "User Data Admin"
        FromDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Include

        ' The asterisk in the caption shows the field is required, matching IsRequired on the
        ' picker.
        FromDateDatePicker_Label = New Label With {.Caption = "From Date: *"}
        FromDateDatePicker_Label.ControlPermissions.SecurityGroup = "User Data Admin"

        ' Uses the same settings as the From picker. Change the range or format on both pickers
        ' together so the two dates stay consistent.
        ToDateDatePicker = New DatePicker With {
            .Name = "ToDateDatePicker",
            .IsRequired = True,
            .MinValue = CDate("01/01/1900"),
            .MaxValue = CDate("01/01/2050"),
            .FormatString = "dd MMM yyyy",
            .Height = 23
        }

        ToDateDatePicker.ControlPermissions.SecurityGroup = "User Data Admin"
        ToDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Include

        ToDateDatePicker_Label = New Label With {.Caption = "To Date: *"}
        ToDateDatePicker_Label.ControlPermissions.SecurityGroup = "User Data Admin"
    End Sub

#End Region

End Class

#End Region

End Namespace
