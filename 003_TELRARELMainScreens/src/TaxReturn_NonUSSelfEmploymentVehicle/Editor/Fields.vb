' Builds the controls for an editor screen that lists non-US self-employment vehicles: header
' labels, a close button, an add-vehicle button, a business filter combo box with its label, and a
' grid. The constructor first fills the shared column properties of the nested Grid_Columns class,
' then builds the Grid from that class's type, so every column is assigned before the grid is
' created. Because those column properties are Shared, each new Fields instance overwrites the
' columns seen by all instances. The nullable state properties start as Nothing and are set by
' other code.
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Common
Imports RalnoRo.WinForms.Controls.Grids.Enums
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.DAL.Silos.TaxSelfEmploymentVehicle_NonUSList
Imports System.ComponentModel
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports VehicleFields = TELRAREL.Common.DAL.Silos.TaxSelfEmploymentVehicle_NonUSList.Fields


Namespace TaxReturn_NonUSSelfEmploymentVehicle.Editor
''' <summary>
''' Implements IFields, so the three header labels are reached through the interface as well as
''' directly.
''' </summary>
Public Class Fields
    Implements IFields
    Private ReadOnly _cfg As Configuration
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
    ''' <summary>
    ''' Starts with a fixed screen identifier; being nullable, a caller can still clear it.
    ''' </summary>
    Public Property AppScreenID As Integer? = 4931
    Public Property MainCancelButton As Button
    Public Property Main_AddTaxSelfEmploymentVehicle_NonUSButton As Button
    Public Property Main_TaxSelfEmploymentIDFilterComboBox As ComboBox
    Public Property Main_TaxSelfEmploymentIDFilterComboBox_Label As Label

    ''' <summary>
    ''' Each of these four values stays Nothing until outside code assigns it, so Nothing means "not
    ''' yet known" rather than false or zero.
    ''' </summary>
    Public Property HasTaxSelfEmploymentVehicle_NonUS As Boolean? = Nothing
    Public Property IsNotValidNationality As Boolean? = Nothing
    Public Property TaxReturnID As Integer? = Nothing
    Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
    Public Property Grid As Grid

    ''' <summary>
    ''' Every control is created here. The grid's column definitions must be assigned before the
    ''' Grid call at the end, because that call receives the Grid_Columns type.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        _cfg = configuration
        HeaderPanelTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(14),
            .ForeColor = Color.White,
            .Caption = "Non-US Self-Employment Vehicles"
        }
        ' No caption is set here, so the subtitle stays blank until other code fills it.
        HeaderPanelSubTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(12),
            .ForeColor = Color.Yellow
        }
        ' The ampersand in the caption makes Alt+C the access key. DefaultTabStop is off, so
        ' tabbing does not stop on Close by default.
        MainCancelButton = New Button With {
            .Name = "CancelButton",
            .Caption = "&Close",
            .Height = 29,
            .DefaultTabStop = False
        }
        ' IsDataAction marks this button as one that acts on data, unlike Close.
        Main_AddTaxSelfEmploymentVehicle_NonUSButton = New Button With {
            .Caption = "&Add Vehicle",
            .Name = "AddTaxSelfEmploymentVehicle_NonUS",
            .Height = 23,
            .IsDataAction = True
        }
        ' Ties the add button to the same security group used by the grid and its columns.
        Main_AddTaxSelfEmploymentVehicle_NonUSButton.ControlPermissions.SecurityGroup = "TDO Submissions"
        Main_TaxSelfEmploymentIDFilterComboBox = New ComboBox With {
            .Name = "Main_TaxSelfEmploymentIDFilterComboBox",
            .IsFilter = True,
            .Height = 23
        }
        ' The filter and its label are given ReadWrite design permission so the user can still
        ' change the filter.
        Main_TaxSelfEmploymentIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
        Main_TaxSelfEmploymentIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .Caption = "Self Employment Business:"}
        Main_TaxSelfEmploymentIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
        ' These bookkeeping columns carry no caption or security group. Only the error button
        ' column has a width (21) and is pinned to the left, so it stays visible while the grid
        ' scrolls sideways.
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.TEXT, columnPin:=Telerik.WinControls.UI.PinnedColumnPosition.None)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.TEXT, columnPin:=Telerik.WinControls.UI.PinnedColumnPosition.None)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.TEXT, columnPin:=Telerik.WinControls.UI.PinnedColumnPosition.None)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.TEXT, columnPin:=Telerik.WinControls.UI.PinnedColumnPosition.None)
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.TEXT, columnWidth:=21, columnPin:=Telerik.WinControls.UI.PinnedColumnPosition.Left)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.TEXT, columnPin:=Telerik.WinControls.UI.PinnedColumnPosition.None)

        ' These ID columns are LONG values with no caption, and they carry the record keys
        ' alongside the visible data.
        Grid_Columns.TaxReturnID = New GridColumn(VehicleFields.TAXRETURNID, ColumnType.LONG, columnPin:=Telerik.WinControls.UI.PinnedColumnPosition.None)
        Grid_Columns.TaxSelfEmploymentID = New GridColumn(VehicleFields.TAXSELFEMPLOYMENTID, ColumnType.LONG, columnPin:=Telerik.WinControls.UI.PinnedColumnPosition.None)
        Grid_Columns.TaxSelfEmploymentVehicleID = New GridColumn(VehicleFields.TAXSELFEMPLOYMENTVEHICLEID, ColumnType.LONG, columnPin:=Telerik.WinControls.UI.PinnedColumnPosition.None)
        Grid_Columns.TrafficLightID = New GridColumn(VehicleFields.TRAFFICLIGHTID, ColumnType.LONG, columnPin:=Telerik.WinControls.UI.PinnedColumnPosition.None)
        ' The vbCrLf in each caption splits the header over two lines. The data columns are
        ' ReadOnly, so values are not edited in the grid cells.
        Grid_Columns.BusinessName = New GridColumn(VehicleFields.BUSINESSNAME, ColumnType.TEXT, "Self Employment" & vbCrLf & "Business", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 100, securityGroup:="TDO Submissions")
        Grid_Columns.VehicleName = New GridColumn(VehicleFields.VEHICLENAME, ColumnType.TEXT, "Vehicle Name" & vbCrLf & "/ Registration", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 76, securityGroup:="TDO Submissions")
        ' The column type is TEXT, but the display and export format "dd MMM yyyy" shows a
        ' two-digit day, an abbreviated month name and a four-digit year, centred in the cell.
        Grid_Columns.CarServiceDate = New GridColumn(VehicleFields.CARSERVICEDATE, ColumnType.TEXT, "Car Service" & vbCrLf & "Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleCenter, displayFormat:="dd MMM yyyy", exportFormat:="dd MMM yyyy")

        ' The "n0" format rounds to a whole number with group separators. Under an en-US culture,
        ' for example, 12345 shows as 12,345. Right alignment keeps the digits lined up across
        ' rows.
        Grid_Columns.BusinessMileageCount = New GridColumn(VehicleFields.BUSINESSMILEAGECOUNT, ColumnType.LONG, "Business" & vbCrLf & "Miles", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleRight, displayFormat:="n0", exportFormat:="n0")
        Grid_Columns.CommutingMileageCount = New GridColumn(VehicleFields.COMMUTINGMILEAGECOUNT, ColumnType.LONG, "Commuting" & vbCrLf & "Miles", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleRight, displayFormat:="n0", exportFormat:="n0")
        Grid_Columns.PersonalMileageCount = New GridColumn(VehicleFields.PERSONALMILEAGECOUNT, ColumnType.LONG, "Personal" & vbCrLf & "Miles", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleRight, displayFormat:="n0", exportFormat:="n0")

        ' This five-wide separator is pinned right, along with the Status and edit-button columns
        ' after it. Together they form a fixed right-hand block that stays visible while the other
        ' columns scroll.
        Grid_Columns.PreSeparator122533 = New GridColumn("PreSeparator122533", ColumnType.SEPARATOR, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.ReadOnly)
        Grid_Columns.QuestionStatusName = New GridColumn(VehicleFields.QUESTIONSTATUSNAME, ColumnType.TEXT, "Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.ReadOnly, False, False, False, False, 20, securityGroup:="TDO Submissions")


        ' This is the only grid column given ReadWrite permission, so the ">>" button in each row
        ' is how a record is opened for editing. The data cells themselves stay read-only.
        Grid_Columns.EditTaxSelfEmploymentVehicle_NonUSButton = New GridColumn("GRID_EDITTAXSELFEMPLOYMENTVEHICLE_NONUSBUTTON", ColumnType.BUTTON, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.ReadWrite, True, securityGroup:="TDO Submissions")

        ' Passes the Grid_Columns type, the vehicle ID field name, ReadWrite permission and the
        ' shared security group. The remaining positional flags go to Grid's constructor exactly
        ' as written, so their order must match its signature.
        Grid = New Grid("Grid",
                        GetType(Grid_Columns),
                        VehicleFields.TAXSELFEMPLOYMENTVEHICLEID,
                        PermissionType.ReadWrite,
                        False,
                        False,
                        True,
                        False,
                        False,
                        False,
                        "TDO Submissions",
                        False,
                        Nothing,
                        Nothing,
                        Nothing,
                        False,
                        True)
    End Sub

    ''' <summary>
    ''' Each property is Shared and is reassigned every time a Fields instance is constructed. Until
    ''' the first construction they are Nothing, and afterwards every instance sees the columns from
    ''' the latest construction.
    ''' </summary>
    Friend Class Grid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property TaxReturnID As GridColumn
        Public Shared Property TaxSelfEmploymentID As GridColumn
        Public Shared Property TaxSelfEmploymentVehicleID As GridColumn
        Public Shared Property TrafficLightID As GridColumn
        Public Shared Property BusinessName As GridColumn
        Public Shared Property VehicleName As GridColumn
        Public Shared Property CarServiceDate As GridColumn
        Public Shared Property BusinessMileageCount As GridColumn
        Public Shared Property CommutingMileageCount As GridColumn
        Public Shared Property PersonalMileageCount As GridColumn
        Public Shared Property PreSeparator122533 As GridColumn
        Public Shared Property QuestionStatusName As GridColumn
        Public Shared Property EditTaxSelfEmploymentVehicle_NonUSButton As GridColumn
    End Class

End Class


End Namespace
