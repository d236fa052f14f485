Imports System.ComponentModel
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Containers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids



Namespace TaxReturn_CapitalGainPropertyRentalPeriod.Editor

Public Class Fields
	Implements IFields

#Region "Private Configuration"
	Private ReadOnly _cfg As Configuration
#End Region

#Region "Sizable Panel: Header Panel Controls"
    Public Property HeaderPanelTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
#End Region


#Region "AppScreen Permissions-only"
    Public Property AppScreenID As Int32? = 5499
#End Region


#Region "Control Declarations: Public"
    Public Property MainCancelButton As Button

    Public Property Main_AddTaxCapitalGainPropertyRentalPeriodButton As Button
    Public Property Main_TaxCapitalGainPropertyIDFilterComboBox As ComboBox
    Public Property Main_TaxCapitalGainPropertyIDFilterComboBox_Label As Label
    Public Property HasTaxCapitalGainPropertyRental As Boolean? = Nothing
    Public Property IsNotValidNationality As Boolean? = Nothing

#End Region

#Region "Shared Variables"
    Public Property TaxReturnID As Int32? = Nothing
    Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
#End Region

#Region "Form Control Declarations: Protected"
    Public Property Grid As Grid
    'Grid Management
    Friend Structure Grid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property TaxCapitalGainPropertyID As GridColumn
        Public Shared Property TaxCapitalGainPropertyRentalPeriodID As GridColumn
        Public Shared Property RentalPeriodFullName As GridColumn
        Public Shared Property EditTaxCapitalGainPropertyRentalPeriodButton As GridColumn
    End Structure
#End Region


#Region "Constructor"
    Public Sub New(configuration As Configuration)
        Me._cfg = configuration

        Me.HeaderPanelTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White,
            .Caption = "Real Property Rental Periods"
        }

        Me.HeaderPanelSubTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(12, False, False),
            .ForeColor = Color.Yellow
        }

        Me.MainCancelButton = New Button() With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}

        Me.Main_AddTaxCapitalGainPropertyRentalPeriodButton = New Button With {.Caption = "&Add Rental Period", .Name = "AddTaxCapitalGainPropertyRentalPeriod", .Height = 23, .IsDataAction = True}
        Me.Main_AddTaxCapitalGainPropertyRentalPeriodButton.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.Main_TaxCapitalGainPropertyIDFilterComboBox = New ComboBox With {.Name = "Main_TaxCapitalGainPropertyIDFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23}
        Me.Main_TaxCapitalGainPropertyIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.IsEditable
        Me.Main_TaxCapitalGainPropertyIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .Caption = "Property: *"}
        Me.Main_TaxCapitalGainPropertyIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.IsEditable

        'Grid Init
        Fields.Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.IsStandard, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.IsAccessible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Fields.Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.IsStandard, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.IsAccessible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Fields.Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.IsStandard, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.IsAccessible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Fields.Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.IsStandard, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.IsAccessible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Fields.Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.IsStandard, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.IsAccessible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Fields.Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.IsStandard, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.IsAccessible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Fields.Grid_Columns.TaxCapitalGainPropertyID = New GridColumn(Common.DAL.Silos.TaxCapitalGainPropertyRentalPeriod_List.Fields.TaxCapitalGainPropertyID, ColumnType.IsHidden, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.IsAccessible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Fields.Grid_Columns.TaxCapitalGainPropertyRentalPeriodID = New GridColumn(Common.DAL.Silos.TaxCapitalGainPropertyRentalPeriod_List.Fields.TaxCapitalGainPropertyRentalPeriodID, ColumnType.IsHidden, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.IsAccessible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Fields.Grid_Columns.RentalPeriodFullName = New GridColumn(Common.DAL.Silos.TaxCapitalGainPropertyRentalPeriod_List.Fields.RentalPeriodFullName, ColumnType.IsStandard, "Real Property Rental Period", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.IsReadOnly, False, False, False, False, 33, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Fields.Grid_Columns.EditTaxCapitalGainPropertyRentalPeriodButton = New GridColumn("GRID_EDITTAXCAPITALGAINPROPERTYRENTALPERIODBUTTON", ColumnType.IsButton, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.IsEditable, True, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid = New Grid("Grid", GetType(Fields.Grid_Columns), Common.DAL.Silos.TaxCapitalGainPropertyRentalPeriod_List.Fields.TaxCapitalGainPropertyRentalPeriodID, PermissionType.IsEditable, False, False, False, False, False, False, "TDO Submissions", False, Nothing, Nothing, Nothing, False, True)

    End Sub

#End Region

End Class

End Namespace
