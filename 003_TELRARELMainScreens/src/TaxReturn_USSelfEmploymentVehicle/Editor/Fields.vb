' Builds the controls for a screen that lists US self-employment vehicles: header labels, a close
' button, an add-vehicle button, a filter combo box with its caption label, and a grid. The
' constructor creates each control first, then fills every column held in the nested Grid_Columns
' structure, and only then creates the Grid, passing it GetType(Grid_Columns) and the vehicle ID
' field as the key. Because the columns are Shared properties, each new Fields instance replaces
' the column objects seen through Grid_Columns by every instance. The nullable state properties
' start as Nothing and are not set anywhere in this class.
Imports RalnoRo.WinForms.Controls

Namespace TaxReturn_USSelfEmploymentVehicle.Editor
	Public Class Fields
		Implements RalnoRo.WinForms.Interfaces.IFields
		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' The three header labels satisfy IFields; the constructor builds the title and subtitle
		''' but leaves HeaderPanelUserInfoLabel as Nothing.
		''' </summary>
		Public Property HeaderPanelTitleLabel As Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
		Public Property HeaderPanelSubTitleLabel As Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
		Public Property HeaderPanelUserInfoLabel As Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
		''' <summary>
		''' Unlike the other nullable properties, which start as Nothing, this one is preset to a
		''' fixed number.
		''' </summary>
		Public Property AppScreenID As Integer? = 4952
		Public Property MainCancelButton As Buttons.Button
		Public Property Main_AddTaxSelfEmploymentVehicle_USButton As Buttons.Button
		Public Property Main_TaxSelfEmploymentIDFilterComboBox As ComboBoxes.ComboBox
		Public Property Main_TaxSelfEmploymentIDFilterComboBox_Label As Labels.Label
		''' <summary>
		''' These four nullable values stay Nothing, meaning not yet known, until something assigns
		''' them; nothing in this class does.
		''' </summary>
		Public Property HasTaxSelfEmploymentVehicle_US As Boolean? = Nothing
		Public Property IsNotValidNationality As Boolean? = Nothing
		Public Property TaxReturnID As Integer? = Nothing
		Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
		Public Property Grid As Grids.Grid

		Public Sub New(configuration As Configuration)
			_cfg = configuration
			' Only the title gets a fixed caption (14-point, white). The subtitle below is
			' 12-point yellow with no caption set here.
			Me.HeaderPanelTitleLabel = New Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "US Self-Employment Vehicles"}
			Me.HeaderPanelSubTitleLabel = New Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
			' DefaultTabStop is False only on this button; the add button below sets IsDataAction
			' instead and is 23 high rather than 29.
			Me.MainCancelButton = New Buttons.Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
			Me.Main_AddTaxSelfEmploymentVehicle_USButton = New Buttons.Button With {.Caption = "&Add Vehicle", .Name = "AddTaxSelfEmploymentVehicle_US", .Height = 23, .IsDataAction = True}
			' The string "TDO Submissions" recurs as the security group on most grid columns and
			' on the grid itself, so renaming it here alone would leave this button in a different
			' group from the grid.
			Me.Main_AddTaxSelfEmploymentVehicle_USButton.ControlPermissions.SecurityGroup = "TDO Submissions"
			' IsFilter on the combo box pairs with IsFilterLabel on its label; both are given
			' DesignPermissionType Execute, so keep the two in step when changing permissions.
			Me.Main_TaxSelfEmploymentIDFilterComboBox = New ComboBoxes.ComboBox With {.Name = "Main_TaxSelfEmploymentIDFilterComboBox", .IsFilter = True, .Height = 23}
			Me.Main_TaxSelfEmploymentIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Execute
			Me.Main_TaxSelfEmploymentIDFilterComboBox_Label = New Labels.Label With {.IsFilterLabel = True, .Caption = "Self Employment Business:"}
			Me.Main_TaxSelfEmploymentIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Execute

			' The six COLUMN_ entries are keyed by literal names, not data field constants; all
			' are TextBox columns with no caption and PermissionType None, and only
			' COLUMN_ERRORBUTTON passes a number (21) in the fourth position and pins Left.
			Grid_Columns.COLUMN_ISVALID = New Grids.GridColumn("COLUMN_ISVALID", Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_HASCHANGED = New Grids.GridColumn("COLUMN_HASCHANGED", Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ISDELETED = New Grids.GridColumn("COLUMN_ISDELETED", Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORFLAG = New Grids.GridColumn("COLUMN_ERRORFLAG", Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORBUTTON = New Grids.GridColumn("COLUMN_ERRORBUTTON", Grids.ColumnType.TextBox, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORTEXT = New Grids.GridColumn("COLUMN_ERRORTEXT", Grids.ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' These four ID columns take their names from the TaxSelfEmploymentVehicle_USList
			' field constants, use MaskEdit, have no caption and keep PermissionType None like the
			' COLUMN_ entries.
			Grid_Columns.TaxReturnID = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxSelfEmploymentVehicle_USList.Fields.TAXRETURNID, Grids.ColumnType.MaskEdit, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.TaxSelfEmploymentID = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxSelfEmploymentVehicle_USList.Fields.TAXSELFEMPLOYMENTID, Grids.ColumnType.MaskEdit, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.TaxSelfEmploymentVehicleID = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxSelfEmploymentVehicle_USList.Fields.TAXSELFEMPLOYMENTVEHICLEID, Grids.ColumnType.MaskEdit, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.TrafficLightID = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxSelfEmploymentVehicle_USList.Fields.TRAFFICLIGHTID, Grids.ColumnType.MaskEdit, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' From here the columns carry captions, PermissionType Read and the "TDO Submissions"
			' group; vbCrLf splits each caption into two header lines. BusinessName and
			' VehicleName put a number (100, 76) in the eleventh position and Nothing in the
			' fourth, while the date and mileage columns do the reverse.
			Grid_Columns.BusinessName = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxSelfEmploymentVehicle_USList.Fields.BUSINESSNAME, Grids.ColumnType.TextBox, "Self Employment" & vbCrLf & "Business", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, 100, Nothing, Nothing, "TDO Submissions", Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.VehicleName = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxSelfEmploymentVehicle_USList.Fields.VEHICLENAME, Grids.ColumnType.TextBox, "Vehicle Name" & vbCrLf & "/ Registration", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, 76, Nothing, Nothing, "TDO Submissions", Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Both format arguments are "dd MMM yyyy": two-digit day, abbreviated month name,
			' four-digit year. The column is a TextBox centred in its cell, not a date editor.
			Grid_Columns.CarServiceDate = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxSelfEmploymentVehicle_USList.Fields.CARSERVICEDATE, Grids.ColumnType.TextBox, "Car Service" & vbCrLf & "Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
			' Format "n0" is the .NET numeric format with group separators and no decimals, so
			' 12345.6 shows as 12,346 under en-US culture. The three mileage columns share the
			' same settings apart from field and caption.
			Grid_Columns.BusinessMileageCount = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxSelfEmploymentVehicle_USList.Fields.BUSINESSMILEAGECOUNT, Grids.ColumnType.MaskEdit, "Business" & vbCrLf & "Miles", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			Grid_Columns.CommutingMileageCount = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxSelfEmploymentVehicle_USList.Fields.COMMUTINGMILEAGECOUNT, Grids.ColumnType.MaskEdit, "Commuting" & vbCrLf & "Miles", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			Grid_Columns.PersonalMileageCount = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxSelfEmploymentVehicle_USList.Fields.PERSONALMILEAGECOUNT, Grids.ColumnType.MaskEdit, "Personal" & vbCrLf & "Miles", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			' A VerticalSeparator column, pinned Right like the Status and edit button columns
			' after it, with 5 in the fourth position; its name is a literal, not a field
			' constant.
			Grid_Columns.PreSeparator122534 = New Grids.GridColumn("PreSeparator122534", Grids.ColumnType.VerticalSeparator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Status is a TextBox pinned Right, with 20 in the eleventh position, as BusinessName
			' and VehicleName have numbers there.
			Grid_Columns.QuestionStatusName = New Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxSelfEmploymentVehicle_USList.Fields.QUESTIONSTATUSNAME, Grids.ColumnType.TextBox, "Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, 20, Nothing, Nothing, "TDO Submissions", Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The only button column and the only one with Execute permission and True in the
			' seventh position; its caption is ">>" and its name is a literal, not a field
			' constant.
			Grid_Columns.EditTaxSelfEmploymentVehicle_USButton = New Grids.GridColumn("GRID_EDITTAXSELFEMPLOYMENTVEHICLE_USBUTTON", Grids.ColumnType.NormalButtonColumn, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.Execute, True, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' Must stay after every Grid_Columns assignment above, since the grid receives that
			' structure's type while the columns are already set. The key is the same
			' TAXSELFEMPLOYMENTVEHICLEID constant that names the TaxSelfEmploymentVehicleID
			' column.
			Me.Grid = New Grids.Grid("Grid", GetType(Grid_Columns), TELRAREL.Common.DAL.Silos.TaxSelfEmploymentVehicle_USList.Fields.TAXSELFEMPLOYMENTVEHICLEID, RalnoRo.WinForms.Security.PermissionType.Execute, False, False, True, False, False, False, "TDO Submissions", False, Nothing, Nothing, Nothing, False, True)

		End Sub

		''' <summary>
		''' Holds no instance data; every member is Shared, so the structure works as a named set of
		''' columns whose values belong to the type and are overwritten by each call to the Fields
		''' constructor.
		''' </summary>
		Friend Structure Grid_Columns
			''' <summary>
			''' The COLUMN_ group matches the literal-named columns built first in the constructor.
			''' </summary>
			Public Shared Property COLUMN_ISVALID As Grids.GridColumn
			Public Shared Property COLUMN_HASCHANGED As Grids.GridColumn
			Public Shared Property COLUMN_ISDELETED As Grids.GridColumn
			Public Shared Property COLUMN_ERRORFLAG As Grids.GridColumn
			Public Shared Property COLUMN_ERRORBUTTON As Grids.GridColumn
			Public Shared Property COLUMN_ERRORTEXT As Grids.GridColumn
			''' <summary>
			''' The four ID columns come next, each named by a TaxSelfEmploymentVehicle_USList field
			''' constant.
			''' </summary>
			Public Shared Property TaxReturnID As Grids.GridColumn
			Public Shared Property TaxSelfEmploymentID As Grids.GridColumn
			Public Shared Property TaxSelfEmploymentVehicleID As Grids.GridColumn
			Public Shared Property TrafficLightID As Grids.GridColumn
			''' <summary>
			''' These entries are the captioned, Read-permission columns, followed by the separator,
			''' status and edit button pinned Right.
			''' </summary>
			Public Shared Property BusinessName As Grids.GridColumn
			Public Shared Property VehicleName As Grids.GridColumn
			Public Shared Property CarServiceDate As Grids.GridColumn
			Public Shared Property BusinessMileageCount As Grids.GridColumn
			Public Shared Property CommutingMileageCount As Grids.GridColumn
			Public Shared Property PersonalMileageCount As Grids.GridColumn
			Public Shared Property PreSeparator122534 As Grids.GridColumn
			Public Shared Property QuestionStatusName As Grids.GridColumn
			Public Shared Property EditTaxSelfEmploymentVehicle_USButton As Grids.GridColumn

		End Structure
	End Class
End Namespace
