' Builds the controls and the grid column layout for the tax thresholds list screen: a header with
' title, subtitle and current-user labels, one tab holding an editable grid, and save and cancel
' buttons. All of it is built in the constructor in a fixed order: header labels, then tab and
' buttons, then every column into the shared Grid_Columns structure, then the Grid from that
' structure's type, and last the TabStrip that wraps the single tab. Editing rights all hang on
' one security group string, "TDO Data Admin", which is repeated on the tab, the save button, each
' editable column, the delete column and the grid. Because the columns live in Shared properties,
' each new instance replaces the column objects seen by every other instance.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports Silos = TELRAREL.Common.DAL.Silos
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace TaxThreshold.List
''' <summary>
''' Holds the built controls so the hosting screen can read them. Only the three header labels carry
''' Implements clauses to IFields; the screen id, tab strip, tab, buttons and grid are plain public
''' properties.
''' </summary>
Public Class Fields : Implements IFields

    ''' <summary>
    ''' Column catalogue for the grid. The properties are Shared, so they belong to the type and not
    ''' to a Fields instance. The Grid is later given GetType(Grid_Columns) rather than column
    ''' objects, so whatever it reads through this type is what the constructor assigned last.
    ''' </summary>
    Friend Structure Grid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property TaxThresholdID As GridColumn
        Public Shared Property CalendarYear As GridColumn
        Public Shared Property PreSeparator105380 As GridColumn
        Public Shared Property FEIEEarningsThreshold As GridColumn
        Public Shared Property PreSeparator105390 As GridColumn
        Public Shared Property ReceivedGiftThreshold As GridColumn
        Public Shared Property ReceivedCorporateGiftThreshold As GridColumn
        Public Shared Property GivenGiftThreshold As GridColumn
        Public Shared Property PreSeparator107258 As GridColumn
        Public Shared Property FTEEarningsThreshold As GridColumn
        Public Shared Property MaxHeadOfHouseholdDependentAge As GridColumn
        Public Shared Property MaxHeadOfHouseholdDependentFTEAge As GridColumn
        Public Shared Property MaxChildTaxCreditDependentAge As GridColumn
        Public Shared Property PreSeparator105386 As GridColumn
        Public Shared Property MaxDependentCount As GridColumn
        Public Shared Property MaxPropertyCount As GridColumn
        Public Shared Property PreSeparator107262 As GridColumn
        Public Shared Property SingleOrMarriedFilingSeparatelyDeduction As GridColumn
        Public Shared Property HeadOfHouseholdDeduction As GridColumn
        Public Shared Property MarriedFilingJointlyDeduction As GridColumn
        Public Shared Property PreSeparator107257 As GridColumn
        Public Shared Property ForeignAssetThreshold As GridColumn
        Public Shared Property PreSeparator107263 As GridColumn
        Public Shared Property SpecifiedForeignFinancialAssetThreshold As GridColumn
        Public Shared Property SpecifiedForeignFinancialAssetThresholdEndOfYear As GridColumn
        Public Shared Property SpecifiedForeignFinancialAssetThresholdMFJ As GridColumn
        Public Shared Property SpecifiedForeignFinancialAssetThresholdEndYearMFJ As GridColumn
        Public Shared Property DeleteButton As GridColumn
    End Structure
    ''' <summary>
    ''' The configuration passed in; its only use in this class is handing it to the tab strip's key
    ''' handler setup at the end of the constructor.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Public Sub New(configuration As Configuration)
        AppScreenID = 4179
        _cfg = configuration

        ' The title caption is fixed text; the subtitle label below gets only a font and colour
        ' here and no caption, so any subtitle text must be set elsewhere.
        HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Tax Thresholds"}
        HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
        ' The caption joins the current user's display name and role with " - " once, at
        ' construction, so it does not follow later changes to the current user. AutoSize is off
        ' and the text is aligned top-right.
        HeaderPanelUserInfoLabel = New Label() With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25F), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

        ' The tab's Name "Grid" is the same string the TabStrip receives as its second argument at
        ' the end of the constructor, so the two must be kept in step if either is renamed.
        GridTab = New Tab() With {.Name = "Grid", .Caption = "Tax Thresholds"}
        ' Ties the tab to the same security group that gates saving and each editable column.
        GridTab.ControlPermissions.SecurityGroup = "TDO Data Admin"
        ' The ampersand in each caption follows the WinForms access-key convention, marking C and
        ' S. Both buttons have DefaultTabStop off; only the save button is flagged as a data
        ' action and given a security group.
        GridCancelButton = New Button() With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
        GridSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        GridSaveButton.ControlPermissions.SecurityGroup = "TDO Data Admin"

        ' The six control columns are all Hidden_Control with PermissionType.Hidden and no caption
        ' or security group. They use NameOf, so each column's name string equals its property
        ' name and stays in step under a rename.
        Grid_Columns.COLUMN_ISVALID = New GridColumn(NameOf(Grid_Columns.COLUMN_ISVALID), ColumnType.Hidden_Control, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn(NameOf(Grid_Columns.COLUMN_HASCHANGED), ColumnType.Hidden_Control, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn(NameOf(Grid_Columns.COLUMN_ISDELETED), ColumnType.Hidden_Control, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn(NameOf(Grid_Columns.COLUMN_ERRORFLAG), ColumnType.Hidden_Control, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Differs from the other control columns only in the fourth argument, 21, and in being
        ' pinned to the left edge rather than unpinned.
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn(NameOf(Grid_Columns.COLUMN_ERRORBUTTON), ColumnType.Hidden_Control, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn(NameOf(Grid_Columns.COLUMN_ERRORTEXT), ColumnType.Hidden_Control, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)


        ' Hidden key column; its field name is the same TAXTHRESHOLDID value the Grid receives as
        ' its third argument, so the two refer to one field.
        Grid_Columns.TaxThresholdID = New GridColumn(Silos.TaxThreshold.Fields.TAXTHRESHOLDID, ColumnType.Nullable_Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The only dropdown column, captioned "Year". It passes the CalendarYear silo's
        ' CALENDARYEAR field in two of its late slots, linking the dropdown to that table's year
        ' field, and sets True in two Boolean slots where the numeric columns set only one.
        Grid_Columns.CalendarYear = New GridColumn(Silos.TaxThreshold.Fields.CALENDARYEAR, ColumnType.Dropdown, "Year", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, True, True, Nothing, Nothing, Nothing, "TDO Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Silos.CalendarYear.Fields.CALENDARYEAR, Silos.CalendarYear.Fields.CALENDARYEAR, Nothing, Nothing, Nothing, Nothing)
        ' Separators are read-only, captionless and take 5 in the width-like fourth slot. They
        ' split the columns into bands: year, FEIE earnings, three gift thresholds, FTE earnings
        ' with three age limits, two flag counts, three standard deductions, foreign asset, and
        ' four specified foreign financial asset thresholds.
        Grid_Columns.PreSeparator105380 = New GridColumn("PreSeparator105380", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Dollar columns share one pattern: Nullable_Integer, 60 in the fourth slot, bounds 0 and
        ' 100000000000.0, right-aligned, and "n0" in two format slots. In .NET "n0" shows group
        ' separators and no decimals, so 112000 reads "112,000" under en-US. vbCrLf splits each
        ' caption onto two header lines.
        Grid_Columns.FEIEEarningsThreshold = New GridColumn(Silos.TaxThreshold.Fields.FEIEEARNINGSTHRESHOLD, ColumnType.Nullable_Integer, "FEIE Earnings" & vbCrLf & "Threshold USD", 60, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, True, Nothing, 0, 100000000000.0, "TDO Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        Grid_Columns.PreSeparator105390 = New GridColumn("PreSeparator105390", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Gift band: received, received from a corporation, and given thresholds, each editable
        ' with the same dollar pattern as the FEIE column.
        Grid_Columns.ReceivedGiftThreshold = New GridColumn(Silos.TaxThreshold.Fields.RECEIVEDGIFTTHRESHOLD, ColumnType.Nullable_Integer, "Received Gift" & vbCrLf & "Threshold USD", 60, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, True, Nothing, 0, 100000000000.0, "TDO Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        Grid_Columns.ReceivedCorporateGiftThreshold = New GridColumn(Silos.TaxThreshold.Fields.RECEIVEDCORPORATEGIFTTHRESHOLD, ColumnType.Nullable_Integer, "Received Gift From" & vbCrLf & "Corporation Threshold USD", 60, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, True, Nothing, 0, 100000000000.0, "TDO Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        Grid_Columns.GivenGiftThreshold = New GridColumn(Silos.TaxThreshold.Fields.GIVENGIFTTHRESHOLD, ColumnType.Nullable_Integer, "Given Gift" & vbCrLf & "Threshold USD", 60, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, True, Nothing, 0, 100000000000.0, "TDO Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        Grid_Columns.PreSeparator107258 = New GridColumn("PreSeparator107258", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Although its neighbours are ages, this column takes the dollar bounds of 0 and
        ' 100000000000.0, as its "USD" caption suggests.
        Grid_Columns.FTEEarningsThreshold = New GridColumn(Silos.TaxThreshold.Fields.FTEEARNINGSTHRESHOLD, ColumnType.Nullable_Integer, "Earning Level" & vbCrLf & "If In FTE USD", 60, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, True, Nothing, 0, 100000000000.0, "TDO Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ' Age columns use bounds 0 and 2000000000 instead of the dollar upper bound; 2000000000
        ' fits below Int32's maximum of 2147483647. Format and alignment match the dollar columns.
        Grid_Columns.MaxHeadOfHouseholdDependentAge = New GridColumn(Silos.TaxThreshold.Fields.MAXHEADOFHOUSEHOLDDEPENDENTAGE, ColumnType.Nullable_Integer, "Head Of Household" & vbCrLf & "Dependent Max Age", 60, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, True, Nothing, 0, 2000000000, "TDO Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        Grid_Columns.MaxHeadOfHouseholdDependentFTEAge = New GridColumn(Silos.TaxThreshold.Fields.MAXHEADOFHOUSEHOLDDEPENDENTFTEAGE, ColumnType.Nullable_Integer, "Head Of Household" & vbCrLf & "Dependent in FTE Max Age", 60, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, True, Nothing, 0, 2000000000, "TDO Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        Grid_Columns.MaxChildTaxCreditDependentAge = New GridColumn(Silos.TaxThreshold.Fields.MAXCHILDTAXCREDITDEPENDENTAGE, ColumnType.Nullable_Integer, "Child Tax Credit" & vbCrLf & "Dependent Max Age", 60, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, True, Nothing, 0, 2000000000, "TDO Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        Grid_Columns.PreSeparator105386 = New GridColumn("PreSeparator105386", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The two flag-count columns share the age columns' bounds of 0 and 2000000000 and the
        ' "n0" format.
        Grid_Columns.MaxDependentCount = New GridColumn(Silos.TaxThreshold.Fields.MAXDEPENDENTCOUNT, ColumnType.Nullable_Integer, "Max Dependent" & vbCrLf & "Flag Count", 60, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, True, Nothing, 0, 2000000000, "TDO Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        Grid_Columns.MaxPropertyCount = New GridColumn(Silos.TaxThreshold.Fields.MAXPROPERTYCOUNT, ColumnType.Nullable_Integer, "Max Property" & vbCrLf & "Flag Count", 60, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, True, Nothing, 0, 2000000000, "TDO Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        Grid_Columns.PreSeparator107262 = New GridColumn("PreSeparator107262", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Standard deduction band: single or married filing separately, head of household, and
        ' married filing jointly, all with the dollar pattern.
        Grid_Columns.SingleOrMarriedFilingSeparatelyDeduction = New GridColumn(Silos.TaxThreshold.Fields.SINGLEORMARRIEDFILINGSEPARATELYDEDUCTION, ColumnType.Nullable_Integer, "Standard Deduction if Single" & vbCrLf & "Or Married Filing Separately USD", 60, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, True, Nothing, 0, 100000000000.0, "TDO Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        Grid_Columns.HeadOfHouseholdDeduction = New GridColumn(Silos.TaxThreshold.Fields.HEADOFHOUSEHOLDDEDUCTION, ColumnType.Nullable_Integer, "Standard Deduction" & vbCrLf & "If Head of Household USD", 60, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, True, Nothing, 0, 100000000000.0, "TDO Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        Grid_Columns.MarriedFilingJointlyDeduction = New GridColumn(Silos.TaxThreshold.Fields.MARRIEDFILINGJOINTLYDEDUCTION, ColumnType.Nullable_Integer, "Standard Deduction" & vbCrLf & "If Married Filing Jointly USD", 60, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, True, Nothing, 0, 100000000000.0, "TDO Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        Grid_Columns.PreSeparator107257 = New GridColumn("PreSeparator107257", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Sits alone between two separators, so it forms a band of one column.
        Grid_Columns.ForeignAssetThreshold = New GridColumn(Silos.TaxThreshold.Fields.FOREIGNASSETTHRESHOLD, ColumnType.Nullable_Integer, "Foreign Asset" & vbCrLf & "Threshold USD", 60, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, True, Nothing, 0, 100000000000.0, "TDO Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        Grid_Columns.PreSeparator107263 = New GridColumn("PreSeparator107263", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Four thresholds in two pairs: during the year and at end of year, first plain and then
        ' with "(MFJ)" in the caption. Each takes the dollar pattern, so a change to one pair
        ' usually belongs in the other.
        Grid_Columns.SpecifiedForeignFinancialAssetThreshold = New GridColumn(Silos.TaxThreshold.Fields.SPECIFIEDFOREIGNFINANCIALASSETTHRESHOLD, ColumnType.Nullable_Integer, "Specified Foreign Financial Asset" & vbCrLf & "Threshold During Year USD", 60, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, True, Nothing, 0, 100000000000.0, "TDO Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        Grid_Columns.SpecifiedForeignFinancialAssetThresholdEndOfYear = New GridColumn(Silos.TaxThreshold.Fields.SPECIFIEDFOREIGNFINANCIALASSETTHRESHOLDENDOFYEAR, ColumnType.Nullable_Integer, "Specified Foreign Financial Asset" & vbCrLf & "At End Of Year USD", 60, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, True, Nothing, 0, 100000000000.0, "TDO Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        Grid_Columns.SpecifiedForeignFinancialAssetThresholdMFJ = New GridColumn(Silos.TaxThreshold.Fields.SPECIFIEDFOREIGNFINANCIALASSETTHRESHOLDMFJ, ColumnType.Nullable_Integer, "Specified Foreign Financial Asset" & vbCrLf & "Threshold During Year USD (MFJ)", 60, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, True, Nothing, 0, 100000000000.0, "TDO Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        Grid_Columns.SpecifiedForeignFinancialAssetThresholdEndYearMFJ = New GridColumn(Silos.TaxThreshold.Fields.SPECIFIEDFOREIGNFINANCIALASSETTHRESHOLDENDYEARMFJ, ColumnType.Nullable_Integer, "Specified Foreign Financial Asset" & vbCrLf & "At End Of Year USD (MFJ)", 60, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, True, Nothing, 0, 100000000000.0, "TDO Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)

        ' Pinned to the right edge with caption "X" and 22 in the fourth slot. Its name string is
        ' the literal "GRID_DELETEBUTTON", not NameOf, so it does not track the property name. It
        ' is gated by the same security group as the editable columns.
        Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.Delete_Button, "X", 22, PinnedColumnPosition.Right, PermissionType.Edit, False, True, False, False, Nothing, Nothing, Nothing, "TDO Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)


        ' Built only after every column property above is assigned, so any read of Grid_Columns
        ' through the type passed here finds them set. The grid is keyed on TAXTHRESHOLDID, given
        ' edit permission and the same security group string.
        Grid = New Grid("Grid", GetType(Grid_Columns), Silos.TaxThreshold.Fields.TAXTHRESHOLDID, PermissionType.Edit, False, False, False, False, False, False, "TDO Data Admin", True, Nothing, Nothing, Nothing, False, False)

        ' Wraps the single GridTab; "Grid" matches that tab's Name set earlier.
        Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
        ' Runs last, after the tab strip exists, and relies on _cfg having been stored at the
        ' start of the constructor.
        Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

    ''' <summary>
    ''' Assigned in the constructor; these three are the only members here that map to IFields.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
    ''' <summary>
    ''' Nullable, but the constructor always sets it, as its first step, to a fixed value.
    ''' </summary>
    Public Property AppScreenID As Integer?

    Public Property Tabs As TabStrip
    Public Property GridTab As Tab
    Public Property GridSaveButton As Button
    Public Property GridCancelButton As Button

    ''' <summary>
    ''' Assigned near the end of the constructor, after all columns and before the tab strip.
    ''' </summary>
    Public Property Grid As Grid

End Class
End Namespace
