' Builds every control of a screen for maintaining TDO Versions and their related tax periods and
' income types: header labels, a three-tab strip, Save and Cancel buttons for each tab, filter
' controls for the two related tabs, and three grids. The constructor does all the work in a fixed
' order. It first stores the configuration, then builds the header, tabs, buttons and filters.
' Next it builds each grid's columns and then that grid, and it builds the tab strip last, which
' is where the configuration is used. Each grid's columns live in Shared properties of a nested
' structure, and the grid is handed that structure's Type.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Layout.Tabs

Namespace TaxReturnType.Details

  ''' <summary>
  ''' Only the three header label properties are mapped to IFields; every other control here is
  ''' reached through the concrete Fields type, so code that holds only the interface sees just the
  ''' header.
  ''' </summary>
  Public Class Fields
  Implements RalnoRo.WinForms.Interfaces.IFields

#Region "Class Variables"

    ''' <summary>
    ''' Assigned once at the start of the constructor and read only at its end, when the tab strip
    ''' is given its key handlers.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#End Region

#Region "Properties"

#Region "Header"

    ''' <summary>
    ''' The title gets a fixed caption and a 14-point white font. The subtitle gets a 12-point
    ''' yellow font but no caption, so it shows no text unless other code assigns one.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label _
      Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label _
      Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label _
      Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

#End Region

    ''' <summary>
    ''' The initializer runs before the constructor body, and the constructor never assigns this
    ''' property, so it keeps this value unless a caller sets another; being nullable, a caller may
    ''' also clear it.
    ''' </summary>
    Public Property AppScreenID As Integer? = 4367

#Region "Tabs"

    ''' <summary>
    ''' Assigned at the very end of the constructor from the three Tab objects below, so it holds
    ''' those same instances rather than copies built separately.
    ''' </summary>
    Public Property Tabs As TabStrip

    ''' <summary>
    ''' Each tab is paired with a Save and a Cancel button, and the two related tabs also with
    ''' filters and a grid. That pairing exists only in the property names; nothing in this class
    ''' places a control on a tab.
    ''' </summary>
    Public Property GridTab As Tab
    Public Property TaxReturnTypeTaxPeriodTab As Tab
    Public Property TaxReturnTypeIncomeTypeTab As Tab

#Region "Tabs Buttons"

    ''' <summary>
    ''' Every Save button is flagged as a data action and restricted to the admin security group;
    ''' the Cancel buttons get neither setting.
    ''' </summary>
    Public Property GridSaveButton As Button
    Public Property GridCancelButton As Button

    Public Property TaxReturnTypeTaxPeriodSaveButton As Button
    Public Property TaxReturnTypeTaxPeriodCancelButton As Button

    Public Property TaxReturnTypeIncomeTypeSaveButton As Button
    Public Property TaxReturnTypeIncomeTypeCancelButton As Button

#End Region

#Region "Filters"

    ''' <summary>
    ''' Filters for the tax-period tab. The combo box is required and its label caption ends with an
    ''' asterisk to match, while the active check box is optional.
    ''' </summary>
    Public Property TaxReturnTypeTaxPeriod_TaxReturnTypeIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property TaxReturnTypeTaxPeriod_TaxReturnTypeIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property TaxReturnTypeTaxPeriod_IsActiveFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
    Public Property TaxReturnTypeTaxPeriod_IsActiveFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Filters for the income-type tab, built with the same settings as the tax-period filters but
    ''' as separate instances, so each tab keeps its own selection.
    ''' </summary>
    Public Property TaxReturnTypeIncomeType_TaxReturnTypeIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property TaxReturnTypeIncomeType_TaxReturnTypeIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property TaxReturnTypeIncomeType_IsActiveFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
    Public Property TaxReturnTypeIncomeType_IsActiveFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label

#End Region

#Region "Grids"

#Region "Grid"

    ''' <summary>
    ''' The main grid, keyed on the TaxReturnType id field and carrying the delete and
    ''' related-records dropdown columns.
    ''' </summary>
    Public Property Grid As RalnoRo.WinForms.Controls.Grids.Grid

    ''' <summary>
    ''' These properties are Shared, so they belong to the structure type and not to any Fields
    ''' instance. Constructing a second Fields overwrites them for every holder of the first. The
    ''' structure is never instantiated here; its Type is what the grid receives.
    ''' </summary>
    Friend Structure Grid_Columns

#Region "Grid System Columns"

      ''' <summary>
      ''' The same six system columns, with the same names, appear in all three column structures,
      ''' and all are hidden.
      ''' </summary>
      Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
      Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
      Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
      Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
      Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
      Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn

#End Region

#Region "Custom Columns"

      ''' <summary>
      ''' Custom columns are bound to field-name constants of the TaxReturnType data class.
      ''' IsNotMaster is hidden, yet both the delete column and the name column are tied to its
      ''' instance.
      ''' </summary>
      Public Shared Property IsNotMaster As RalnoRo.WinForms.Controls.Grids.GridColumn
      Public Shared Property TaxReturnTypeID As RalnoRo.WinForms.Controls.Grids.GridColumn
      Public Shared Property TaxReturnTypeName As RalnoRo.WinForms.Controls.Grids.GridColumn
      Public Shared Property VersionNo As RalnoRo.WinForms.Controls.Grids.GridColumn
      Public Shared Property IsMaster As RalnoRo.WinForms.Controls.Grids.GridColumn
      Public Shared Property DeleteButton As RalnoRo.WinForms.Controls.Grids.GridColumn
      Public Shared Property GridDropdownButton As RalnoRo.WinForms.Controls.Grids.GridColumn

#End Region

    End Structure

#End Region

#Region "TaxReturnTypeTaxPeriodGrid"

    ''' <summary>
    ''' Grid for the tax periods linked to a TDO Version, keyed on the link record's own id rather
    ''' than on the TaxReturnType id.
    ''' </summary>
    Public Property TaxReturnTypeTaxPeriodGrid As RalnoRo.WinForms.Controls.Grids.Grid

    ''' <summary>
    ''' Same layout as the main grid's column structure, with the same Shared-property behaviour,
    ''' but with no delete or dropdown column.
    ''' </summary>
    Friend Structure TaxReturnTypeTaxPeriodGrid_Columns

#Region "Grid System Columns"

      Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
      Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
      Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
      Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
      Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
      Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn

#End Region

#Region "Custom Columns"

      ''' <summary>
      ''' The three id columns are hidden Int columns; only the period name and the active flag are
      ''' visible.
      ''' </summary>
      Public Shared Property TaxPeriodID As RalnoRo.WinForms.Controls.Grids.GridColumn
      Public Shared Property TaxReturnTypeID As RalnoRo.WinForms.Controls.Grids.GridColumn
      Public Shared Property TaxReturnTypeTaxPeriodID As RalnoRo.WinForms.Controls.Grids.GridColumn
      Public Shared Property TaxPeriodName As RalnoRo.WinForms.Controls.Grids.GridColumn
      Public Shared Property IsActive As RalnoRo.WinForms.Controls.Grids.GridColumn

#End Region

    End Structure
#End Region

#Region "TaxReturnTypeIncomeTypeGrid"

    ''' <summary>
    ''' Grid for the income types linked to a TDO Version, keyed on the link record's own id.
    ''' </summary>
    Public Property TaxReturnTypeIncomeTypeGrid As RalnoRo.WinForms.Controls.Grids.Grid

    ''' <summary>
    ''' Mirrors the tax-period column structure, with the income-type field constants in place of
    ''' the tax-period ones.
    ''' </summary>
    Friend Structure TaxReturnTypeIncomeTypeGrid_Columns

#Region "Grid System Columns"

      Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
      Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
      Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
      Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
      Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
      Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn

#End Region

#Region "Custom Columns"

      ''' <summary>
      ''' As in the tax-period grid, the three ids are hidden and only the name and the active flag
      ''' are shown.
      ''' </summary>
      Public Shared Property IncomeTypeID As RalnoRo.WinForms.Controls.Grids.GridColumn
      Public Shared Property TaxReturnTypeID As RalnoRo.WinForms.Controls.Grids.GridColumn
      Public Shared Property TaxReturnTypeIncomeTypeID As RalnoRo.WinForms.Controls.Grids.GridColumn
      Public Shared Property IncomeTypeName As RalnoRo.WinForms.Controls.Grids.GridColumn
      Public Shared Property IsActive As RalnoRo.WinForms.Controls.Grids.GridColumn

#End Region

    End Structure
#End Region

#End Region

#Region "Empty Columns"

#End Region

#End Region

#End Region


    ''' <summary>
    ''' Steps run in a fixed order: store the configuration, build the header, the tabs and buttons,
    ''' the filters, then each grid's columns before that grid, and the tab strip last. No data is
    ''' loaded and no event handler is attached here.
    ''' </summary>
    Public Sub New(configuration As Configuration)

      ' Stored first, although it is only needed at the final step.
      _cfg = configuration

#Region "App Screen ID"

#End Region

#Region "Header"

      ' Fonts come from StyleHelper with a point size; the title is the only header label given a
      ' fixed caption.
      HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
        .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
        .ForeColor = Color.White,
        .Caption = "TDO Versions"
      }

      ' Left without a caption, unlike the other two header labels.
      HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
        .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
        .ForeColor = Color.Yellow
      }

      ' The caption is concatenated once, at construction, as the display name, a spaced hyphen
      ' and the role, for example "DisplayName - UserRole". A later change of the current user
      ' does not update it from this class. With AutoSize off, the TopRight alignment keeps the
      ' text in the top-right corner of whatever box the layout gives it.
      HeaderPanelUserInfoLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
        .Caption = RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole,
        .AutoSize = False,
        .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25F, False, False),
        .ForeColor = Color.White,
        .TextAlignment = ContentAlignment.TopRight
      }

#End Region

#Region "Tabs"

#Region "Grid Tab"

      ' The Name "Grid" is the same string passed to the TabStrip at the end, so the two must be
      ' changed together.
      GridTab = New Tab() With {
        .Name = "Grid",
        .Caption = "TDO Versions"
      }
      ' Access to the tab is tied to the admin security group, the same group used by the Save
      ' buttons and most editable columns.
      GridTab.ControlPermissions.SecurityGroup = "TDO Data Admin"

      ' All three Cancel buttons share the Name "CancelButton", so code telling them apart must
      ' use these properties, not the name. The height of 29 and DefaultTabStop False match the
      ' Save buttons.
      GridCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
        .Name = "CancelButton",
        .Caption = "&Cancel",
        .Height = 29,
        .DefaultTabStop = False
      }

      ' The Save button gets no Name. IsDataAction marks it as the button that commits grid
      ' changes.
      GridSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
        .IsDataAction = True,
        .Caption = "&Save",
        .Height = 29,
        .DefaultTabStop = False
      }

      ' Only Save is put under the security group; Cancel gets no group of its own.
      GridSaveButton.ControlPermissions.SecurityGroup = "TDO Data Admin"

#End Region

#Region "TaxReturnTypeTaxPeriod Tab"

      ' The Name "TaxReturnTypeTaxPeriod" matches the prefix of this tab's filter control names.
      TaxReturnTypeTaxPeriodTab = New Tab() With {
        .Name = "TaxReturnTypeTaxPeriod",
        .Caption = "TDO Version Tax Periods"
      }
      TaxReturnTypeTaxPeriodTab.ControlPermissions.SecurityGroup = "TDO Data Admin"

      ' Same settings as the main tab's Cancel button, including the shared Name.
      TaxReturnTypeTaxPeriodCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
        .Name = "CancelButton",
        .Caption = "&Cancel",
        .Height = 29,
        .DefaultTabStop = False
      }

      ' Same settings as the main tab's Save button.
      TaxReturnTypeTaxPeriodSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
        .IsDataAction = True,
        .Caption = "&Save",
        .Height = 29,
        .DefaultTabStop = False
      }

      ' Same security group as the other Save buttons.
      TaxReturnTypeTaxPeriodSaveButton.ControlPermissions.SecurityGroup = "TDO Data Admin"

#End Region

#Region "TaxReturnTypeIncomeType Tab"

      ' The Name "TaxReturnTypeIncomeType" matches the prefix of this tab's filter control names.
      TaxReturnTypeIncomeTypeTab = New Tab() With {
        .Name = "TaxReturnTypeIncomeType",
        .Caption = "TDO Version Income Types"
      }
      TaxReturnTypeIncomeTypeTab.ControlPermissions.SecurityGroup = "TDO Data Admin"

      ' Same settings as the other Cancel buttons, including the shared Name.
      TaxReturnTypeIncomeTypeCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
        .Name = "CancelButton",
        .Caption = "&Cancel",
        .Height = 29,
        .DefaultTabStop = False
      }

      ' Same settings as the other Save buttons.
      TaxReturnTypeIncomeTypeSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
        .IsDataAction = True,
        .Caption = "&Save",
        .Height = 29,
        .DefaultTabStop = False
      }

      ' Same security group as the other Save buttons.
      TaxReturnTypeIncomeTypeSaveButton.ControlPermissions.SecurityGroup = "TDO Data Admin"

#End Region

#End Region

#Region "Filters"

      ' Marked as both required and a filter. The height of 23 matches the check box, so the two
      ' filter rows line up in height.
      TaxReturnTypeTaxPeriod_TaxReturnTypeIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() _
      With {.Name = "TaxReturnTypeTaxPeriod_TaxReturnTypeIDFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23}
      ' Every filter control and filter label gets AllowView as its design permission, unlike the
      ' grid columns, which mix Hide, AllowView and AllowEdit.
      TaxReturnTypeTaxPeriod_TaxReturnTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.AllowView
      ' The asterisk in the caption mirrors the combo box's IsRequired flag; the check box label
      ' has none.
      TaxReturnTypeTaxPeriod_TaxReturnTypeIDFilterComboBox_Label =
        New RalnoRo.WinForms.Controls.Labels.Label() With {.IsFilterLabel = True, .Caption = "TDO Version: *"}
      TaxReturnTypeTaxPeriod_TaxReturnTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType =
        RalnoRo.WinForms.Security.PermissionType.AllowView
      ' The check box is a filter but not required.
      TaxReturnTypeTaxPeriod_IsActiveFilterCheckBox = _
        New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox() _
        With {.Name = "TaxReturnTypeTaxPeriod_IsActiveFilterCheckBox", .IsFilter = True, .Height = 23}
      ' Same design permission as the combo box above.
      TaxReturnTypeTaxPeriod_IsActiveFilterCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.AllowView
      ' A filter label with no asterisk, matching the optional check box.
      TaxReturnTypeTaxPeriod_IsActiveFilterCheckBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.IsFilterLabel = True, .Caption = "Active?:"}
      TaxReturnTypeTaxPeriod_IsActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.AllowView

      ' Same settings as the tax-period combo box, but a separate instance whose Name carries the
      ' income-type prefix.
      TaxReturnTypeIncomeType_TaxReturnTypeIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() _
      With {.Name = "TaxReturnTypeIncomeType_TaxReturnTypeIDFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23}
      ' AllowView, as on every filter control.
      TaxReturnTypeIncomeType_TaxReturnTypeIDFilterComboBox.ControlPermissions.DesignPermissionType =
        RalnoRo.WinForms.Security.PermissionType.AllowView
      ' Asterisk caption again marks the required combo box.
      TaxReturnTypeIncomeType_TaxReturnTypeIDFilterComboBox_Label =
        New RalnoRo.WinForms.Controls.Labels.Label() With {.IsFilterLabel = True, .Caption = "TDO Version: *"}
      TaxReturnTypeIncomeType_TaxReturnTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.AllowView
      ' Optional active filter for the income-type tab.
      TaxReturnTypeIncomeType_IsActiveFilterCheckBox =
        New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox() _
             With {.Name = "TaxReturnTypeIncomeType_IsActiveFilterCheckBox", .IsFilter = True, .Height = 23}
      TaxReturnTypeIncomeType_IsActiveFilterCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.AllowView
      ' No asterisk, as the check box is optional.
      TaxReturnTypeIncomeType_IsActiveFilterCheckBox_Label =
        New RalnoRo.WinForms.Controls.Labels.Label() With {.IsFilterLabel = True, .Caption = "Active?:"}
      TaxReturnTypeIncomeType_IsActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.AllowView

#End Region

#Region "Grids"

#Region "Grid"

      ' The GridColumn constructor is fully positional, so each argument's meaning depends on its
      ' slot. System columns pass their own name as a string, BoundText as the type, Nothing in
      ' the caption slot and Hide as the permission.
      Grid_Columns.COLUMN_ISVALID =
        New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", RalnoRo.WinForms.Controls.Grids.ColumnType.BoundText, Nothing, Nothing,
                                                           Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide,
                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                           RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' Identical to the column above except for the name.
      Grid_Columns.COLUMN_HASCHANGED =
        New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", RalnoRo.WinForms.Controls.Grids.ColumnType.BoundText, Nothing, Nothing,
                                                           Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide,
                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                           RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' Identical to the other system columns except for the name.
      Grid_Columns.COLUMN_ISDELETED =
        New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", RalnoRo.WinForms.Controls.Grids.ColumnType.BoundText, Nothing, Nothing,
                                                           Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide,
                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                           RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' Identical to the other system columns except for the name.
      Grid_Columns.COLUMN_ERRORFLAG =
        New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", RalnoRo.WinForms.Controls.Grids.ColumnType.BoundText, Nothing, Nothing,
                                                           Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide,
                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                           RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' Differs from the other system columns only by passing 21 in the fourth slot and pinning to
      ' the left. Telerik keeps a left-pinned column in view while the grid scrolls horizontally.
      Grid_Columns.COLUMN_ERRORBUTTON =
        New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.BoundText, Nothing, 21,
                                                           Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.Hide,
                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                           RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' Identical to the first system columns except for the name.
      Grid_Columns.COLUMN_ERRORTEXT =
        New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", RalnoRo.WinForms.Controls.Grids.ColumnType.BoundText, Nothing, Nothing,
                                                           Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide,
                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                           RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

#Region "Custom Columns Grid"

      ' Built before the other custom columns because the delete column and the name column's
      ' RuleColumn take this instance. Until it is assigned, the Shared property is Nothing, so
      ' moving this step later would hand them Nothing.
      Grid_Columns.IsNotMaster =
        New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.TaxReturnType.Fields.ISNOTMASTER,
                                                           RalnoRo.WinForms.Controls.Grids.ColumnType.Check, Nothing, Nothing,
                                                           Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide,
                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                           RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' A hidden Int column bound to the same field constant that the Grid constructor later
      ' receives as its key.
      Grid_Columns.TaxReturnTypeID =
        New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.TaxReturnType.Fields.TAXRETURNTYPEID,
                                                           RalnoRo.WinForms.Controls.Grids.ColumnType.Int, Nothing, Nothing,
                                                           Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide,
                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                           RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' Visible but only AllowView, with a caption, 30 in the eleventh slot, True in the tenth and
      ' the admin group. Its RuleColumn is set after the dropdown column is built.
      Grid_Columns.TaxReturnTypeName =
        New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.TaxReturnType.Fields.TAXRETURNTYPENAME,
                                                           RalnoRo.WinForms.Controls.Grids.ColumnType.BoundText,
                                                           "TDO Version Name", Nothing,
                                                           Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.AllowView,
                                                           False, False, False, True, 30, Nothing, Nothing, "TDO Data Admin",
                                                           RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' Editable and right-aligned, as numbers are. The custom format "################0" writes
      ' the integer with no group separators and at least one digit, so 12345 gives "12345" and 0
      ' gives "0". The standard "d0" also gives "12345" for 12345.
      Grid_Columns.VersionNo =
        New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.TaxReturnType.Fields.VERSIONNO,
                                                           RalnoRo.WinForms.Controls.Grids.ColumnType.Int, "Version No", 60,
                                                           Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.AllowEdit,
                                                           False, False, False, False, Nothing, Nothing, Nothing, "TDO Data Admin",
                                                           RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)

      ' An editable check column, centered. IsMaster and IsNotMaster are bound to separate fields,
      ' and nothing here links them beyond IsNotMaster serving as a rule column.
      Grid_Columns.IsMaster =
        New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.TaxReturnType.Fields.ISMASTER,
                                                           RalnoRo.WinForms.Controls.Grids.ColumnType.Check, "Master?", 60,
                                                           Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.AllowEdit,
                                                           False, False, False, False, Nothing, Nothing, Nothing, "TDO Data Admin",
                                                           RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' Not bound to a data field; its name "GRID_DELETEBUTTON" is a plain string. It is pinned
      ' right, passes True in the second boolean slot where other columns pass False, and is the
      ' only column here whose final argument is a column: the IsNotMaster instance.
      Grid_Columns.DeleteButton =
        New RalnoRo.WinForms.Controls.Grids.GridColumn("GRID_DELETEBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.DeleteButton, "X", 22,
                                                           Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.AllowView,
                                                           False, True, False, False, Nothing, Nothing, Nothing, "TDO Data Admin",
                                                           RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing,
                                                           Grid_Columns.IsNotMaster)


      ' The menu item names its parent column by the string "GridDropdownButton", not by the
      ' object, so it can be created before that column exists. The string must stay equal to the
      ' column's name.
      Dim btnTaxPeriod =
            New RalnoRo.WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_EDITTAXRETURNTYPE_TAXPERIODBUTTON", "Tax Period >>", Nothing,
                                                                       "GridDropdownButton", "TDO Data Admin", False, False, Nothing, Nothing, Nothing)

      ' Built like the tax-period item, with its own name and caption but the same parent string
      ' and security group.
      Dim btnIncomeType =
            New RalnoRo.WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_EDITTAXRETURNTYPE_INCOMETYPEBUTTON", "Income Type >>", Nothing,
                                                                       "GridDropdownButton", "TDO Data Admin", False, False, Nothing, Nothing, Nothing)

      ' The only column that passes a menu item list. Its security group is "Universal Full
      ' Access", while the two items carry the admin group. It is pinned right like the delete
      ' column.
      Grid_Columns.GridDropdownButton =
        New RalnoRo.WinForms.Controls.Grids.GridColumn("GridDropdownButton", RalnoRo.WinForms.Controls.Grids.ColumnType.DropdownButton, "View Related >>", 100,
                                                           Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.AllowView,
                                                           False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access",
                                                           RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft, Nothing, Nothing,
                                                           New List(Of RalnoRo.WinForms.Controls.Grids.DropDownButtonMenuItem) From
                                                           {
                                                             btnTaxPeriod,
                                                             btnIncomeType
                                                           }, Nothing, Nothing, Nothing)
#End Region

      ' Set as a property after construction, whereas the delete column received the same
      ' IsNotMaster instance through its constructor; both end up referring to one object.
      Grid_Columns.TaxReturnTypeName.RuleColumn = Grid_Columns.IsNotMaster

      ' Receives the column structure's Type plus the key field constant, after every Shared
      ' column above is assigned. Compared with the two related grids, it passes False in the
      ' fifth boolean slot where they pass True, and True in the twelfth argument where they pass
      ' False.
      Grid = New RalnoRo.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), Common.DAL.Silos.TaxReturnType.Fields.TAXRETURNTYPEID,
                                                          RalnoRo.WinForms.Security.PermissionType.AllowView, False, False, False, False, False, False,
                                                          "TDO Data Admin", True, Nothing, Nothing, Nothing, False, False)

#End Region

#Region "TaxReturnTypeTaxPeriodGrid"

      ' New instances with the same arguments as the main grid's system columns; nothing is shared
      ' between the three structures.
      TaxReturnTypeTaxPeriodGrid_Columns.COLUMN_ISVALID =
        New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", RalnoRo.WinForms.Controls.Grids.ColumnType.BoundText, Nothing, Nothing,
                                                           Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide,
                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                           RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' Same as the main grid's changed-flag column.
      TaxReturnTypeTaxPeriodGrid_Columns.COLUMN_HASCHANGED =
        New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", RalnoRo.WinForms.Controls.Grids.ColumnType.BoundText, Nothing, Nothing,
                                                           Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide,
                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                           RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' Same as the main grid's deleted-flag column.
      TaxReturnTypeTaxPeriodGrid_Columns.COLUMN_ISDELETED =
        New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", RalnoRo.WinForms.Controls.Grids.ColumnType.BoundText, Nothing, Nothing,
                                                           Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide,
                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                           RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' Same as the main grid's error-flag column.
      TaxReturnTypeTaxPeriodGrid_Columns.COLUMN_ERRORFLAG =
        New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", RalnoRo.WinForms.Controls.Grids.ColumnType.BoundText, Nothing, Nothing,
                                                           Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide,
                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                           RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' Like its counterpart in the main grid, it passes 21 and is pinned left.
      TaxReturnTypeTaxPeriodGrid_Columns.COLUMN_ERRORBUTTON =
        New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.BoundText, Nothing, 21,
                                                           Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.Hide,
                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                           RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' Same as the main grid's error-text column.
      TaxReturnTypeTaxPeriodGrid_Columns.COLUMN_ERRORTEXT =
        New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", RalnoRo.WinForms.Controls.Grids.ColumnType.BoundText, Nothing, Nothing,
                                                           Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide,
                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                           RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' All three id columns of this grid are hidden Int columns bound to the link record's field
      ' constants.
      TaxReturnTypeTaxPeriodGrid_Columns.TaxPeriodID =
        New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.TaxReturnTypeTaxPeriod.Fields.TAXPERIODID, RalnoRo.WinForms.Controls.Grids.ColumnType.Int, Nothing, Nothing,
                                                           Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide,
                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                           RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Holds the parent TDO Version id for each row.
      TaxReturnTypeTaxPeriodGrid_Columns.TaxReturnTypeID =
        New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.TaxReturnTypeTaxPeriod.Fields.TAXRETURNTYPEID, RalnoRo.WinForms.Controls.Grids.ColumnType.Int, Nothing, Nothing,
                                                           Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide,
                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                           RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Also the field this grid is keyed on.
      TaxReturnTypeTaxPeriodGrid_Columns.TaxReturnTypeTaxPeriodID =
        New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.TaxReturnTypeTaxPeriod.Fields.TAXRETURNTYPETAXPERIODID, RalnoRo.WinForms.Controls.Grids.ColumnType.Int, Nothing, Nothing,
                                                           Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide,
                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                           RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' The only editable column in this grid; it passes 30 in the same slot the main grid's name
      ' column uses.
      TaxReturnTypeTaxPeriodGrid_Columns.TaxPeriodName =
        New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.TaxReturnTypeTaxPeriod.Fields.TAXPERIODNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.BoundText, "Tax Period", Nothing,
                                                           Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.AllowEdit,
                                                           False, False, False, False, 30, Nothing, Nothing, "TDO Data Admin",
                                                           RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' AllowView with True in the tenth slot and the admin group, the same combination the main
      ' grid's name column uses.
      TaxReturnTypeTaxPeriodGrid_Columns.IsActive =
        New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.TaxReturnTypeTaxPeriod.Fields.ISACTIVE, RalnoRo.WinForms.Controls.Grids.ColumnType.Check, "Active?", 60,
                                                           Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.AllowView,
                                                           False, False, False, True, Nothing, Nothing, Nothing, "TDO Data Admin",
                                                           RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' Keyed on the link record id. It shares the boolean pattern of the income-type grid, which
      ' differs from the main grid's.
      TaxReturnTypeTaxPeriodGrid = New RalnoRo.WinForms.Controls.Grids.Grid("TaxReturnTypeTaxPeriodGrid", GetType(TaxReturnTypeTaxPeriodGrid_Columns),
                                                                                Common.DAL.Silos.TaxReturnTypeTaxPeriod.Fields.TAXRETURNTYPETAXPERIODID,
                                                                                RalnoRo.WinForms.Security.PermissionType.AllowView, False, False, False, False, True, False,
                                                                                "TDO Data Admin", False, Nothing, Nothing, Nothing, False, False)

#End Region

#Region "TaxReturnTypeIncomeTypeGrid"

      ' New instances again, with the same arguments as the other grids' system columns.
      TaxReturnTypeIncomeTypeGrid_Columns.COLUMN_ISVALID =
        New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", RalnoRo.WinForms.Controls.Grids.ColumnType.BoundText, Nothing, Nothing,
                                                           Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide,
                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                           RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' Same as its counterparts in the other grids.
      TaxReturnTypeIncomeTypeGrid_Columns.COLUMN_HASCHANGED =
        New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", RalnoRo.WinForms.Controls.Grids.ColumnType.BoundText, Nothing, Nothing,
                                                           Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide,
                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                           RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' Same as its counterparts in the other grids.
      TaxReturnTypeIncomeTypeGrid_Columns.COLUMN_ISDELETED =
        New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", RalnoRo.WinForms.Controls.Grids.ColumnType.BoundText, Nothing, Nothing,
                                                           Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide,
                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                           RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' Same as its counterparts in the other grids.
      TaxReturnTypeIncomeTypeGrid_Columns.COLUMN_ERRORFLAG =
        New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", RalnoRo.WinForms.Controls.Grids.ColumnType.BoundText, Nothing, Nothing,
                                                           Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide,
                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                           RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' Pinned left and passing 21, as in the other two grids.
      TaxReturnTypeIncomeTypeGrid_Columns.COLUMN_ERRORBUTTON =
        New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.BoundText, Nothing, 21,
                                                           Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.Hide,
                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                           RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' Same as its counterparts in the other grids.
      TaxReturnTypeIncomeTypeGrid_Columns.COLUMN_ERRORTEXT =
        New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", RalnoRo.WinForms.Controls.Grids.ColumnType.BoundText, Nothing, Nothing,
                                                           Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide,
                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                           RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' Hidden Int id columns, built the same way as in the tax-period grid.
      TaxReturnTypeIncomeTypeGrid_Columns.IncomeTypeID =
        New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.TaxReturnTypeIncomeType.Fields.INCOMETYPEID, RalnoRo.WinForms.Controls.Grids.ColumnType.Int, Nothing, Nothing,
                                                           Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide,
                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                           RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Holds the parent TDO Version id for each row.
      TaxReturnTypeIncomeTypeGrid_Columns.TaxReturnTypeID =
        New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.TaxReturnTypeIncomeType.Fields.TAXRETURNTYPEID, RalnoRo.WinForms.Controls.Grids.ColumnType.Int, Nothing, Nothing,
                                                           Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide,
                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                           RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Also the field this grid is keyed on.
      TaxReturnTypeIncomeTypeGrid_Columns.TaxReturnTypeIncomeTypeID =
        New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.TaxReturnTypeIncomeType.Fields.TAXRETURNTYPEINCOMETYPEID, RalnoRo.WinForms.Controls.Grids.ColumnType.Int, Nothing, Nothing,
                                                           Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hide,
                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                           RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' Editable, with the same arguments as the tax-period name column except for 57 where that
      ' column passes 30.
      TaxReturnTypeIncomeTypeGrid_Columns.IncomeTypeName =
        New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.TaxReturnTypeIncomeType.Fields.INCOMETYPENAME, RalnoRo.WinForms.Controls.Grids.ColumnType.BoundText, "Income Type", Nothing,
                                                           Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.AllowEdit,
                                                           False, False, False, False, 57, Nothing, Nothing, "TDO Data Admin",
                                                           RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' Same arguments as the tax-period grid's active column, bound to this data class's field.
      TaxReturnTypeIncomeTypeGrid_Columns.IsActive =
        New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.TaxReturnTypeIncomeType.Fields.ISACTIVE, RalnoRo.WinForms.Controls.Grids.ColumnType.Check, "Active?", 60,
                                                           Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.AllowView,
                                                           False, False, False, True, Nothing, Nothing, Nothing, "TDO Data Admin",
                                                           RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' Built with the same arguments as the tax-period grid apart from its name, column type and
      ' key field.
      TaxReturnTypeIncomeTypeGrid = New RalnoRo.WinForms.Controls.Grids.Grid("TaxReturnTypeIncomeTypeGrid", GetType(TaxReturnTypeIncomeTypeGrid_Columns),
                                                                                 Common.DAL.Silos.TaxReturnTypeIncomeType.Fields.TAXRETURNTYPEINCOMETYPEID,
                                                                                 RalnoRo.WinForms.Security.PermissionType.AllowView, False, False, False, False, True, False,
                                                                                 "TDO Data Admin", False, Nothing, Nothing, Nothing, False, False)

#End Region

#End Region

      ' The list order sets the order of the tabs in the strip. The second argument equals
      ' GridTab's Name and must stay in step with it.
      Tabs = New TabStrip(
        New List(Of Tab)(
          {
            GridTab,
            TaxReturnTypeTaxPeriodTab,
            TaxReturnTypeIncomeTypeTab
          }), "Grid")

      ' The only use of the stored configuration. It runs after the strip holds all three tabs.
      Tabs.UseCustomKeyHandlers(_cfg)

    End Sub

  End Class

End Namespace
