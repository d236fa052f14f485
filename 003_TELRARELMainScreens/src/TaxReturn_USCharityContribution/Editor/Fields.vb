' Builds the header labels, buttons and grid column definitions for an editor screen listing the
' non-cash charitable contributions of a tax return, and exposes them as properties, three of them
' through IFields. The constructor must run before anything reads these members: it fills the
' shared properties of the nested Grid_Columns structure, then creates the Grid from that
' structure's type. The grid is keyed on the contribution ID field. The other properties hold
' screen state (tax return ID, final-status flag, version number and two flags) that start as
' Nothing, and nothing in this class assigns them.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports Telerik.WinControls.UI

Namespace TaxReturn_USCharityContribution.Editor
    Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Each GridColumn and the Grid take long positional argument lists, so a value placed in
        ''' the wrong slot still compiles; compare with a neighbouring column before changing one.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration

            ' The title carries a fixed caption, while the subtitle is given only font and colour
            ' here, so its text stays empty until something assigns it.
            HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "US Non-Cash Charitable Contributions"}
            HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}

            MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
            ' IsDataAction is set only on this button, not on the Close button above.
            Main_AddTaxCharityContributionButton = New Button With {.Caption = "&Add US Non-Cash Charity Contribution", .Name = "AddTaxCharityContribution", .Height = 23, .IsDataAction = True}
            ' This group name is the same string passed to every editable column and to the Grid
            ' below, so renaming it means changing each occurrence.
            Main_AddTaxCharityContributionButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' These six bookkeeping columns have no caption and only View permission, and they are
            ' mapped by literal names rather than DAL field constants.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The error button column is the only one of the six given a width (21) and pinned to
            ' the left edge.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The two ID columns bind to DAL field constants, are numeric and view-only, and have
            ' no caption.
            Grid_Columns.TaxCharityContributionID = New GridColumn(Common.DAL.Silos.TaxCharityContribution_List.Fields.TAXCHARITYCONTRIBUTIONID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TaxReturnID = New GridColumn(Common.DAL.Silos.TaxCharityContribution_List.Fields.TAXRETURNID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Unlike the date and amount columns, the fourth argument is Nothing here; the 100
            ' (and 129 for the address) sits in the eleventh slot instead.
            Grid_Columns.CharityName = New GridColumn(Common.DAL.Silos.TaxCharityContribution_List.Fields.CHARITYNAME, ColumnType.Text, "Charity / Organization Name", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, 100, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.CharityShortAddress = New GridColumn(Common.DAL.Silos.TaxCharityContribution_List.Fields.CHARITYSHORTADDRESS, ColumnType.Text, "Charity Address", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, 129, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The date columns are declared as Text but get the "dd MMM yyyy" pattern in both
            ' format slots, giving a two-digit day, an abbreviated month name and a four-digit
            ' year; vbCrLf splits the header over two lines.
            Grid_Columns.DonationDate = New GridColumn(Common.DAL.Silos.TaxCharityContribution_List.Fields.DONATIONDATE, ColumnType.Text, "Property" & vbCrLf & "Donation Date", 90, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
            Grid_Columns.PropertyAcquiredDate = New GridColumn(Common.DAL.Silos.TaxCharityContribution_List.Fields.PROPERTYACQUIREDDATE, ColumnType.Text, "Property" & vbCrLf & "Acquired Date", 90, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
            ' With commas between digit placeholders, the custom pattern groups thousands and
            ' always shows two decimals, so 1234.5 renders as "1,234.50"; the second slot uses the
            ' standard "n2" format.
            Grid_Columns.CostAmt = New GridColumn(Common.DAL.Silos.TaxCharityContribution_List.Fields.COSTAMT, ColumnType.Numeric, "Cost" & vbCrLf & "Value (USD)", 90, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            Grid_Columns.FairMarketValue = New GridColumn(Common.DAL.Silos.TaxCharityContribution_List.Fields.FAIRMARKETVALUE, ColumnType.Numeric, "Fair Market" & vbCrLf & "Value (USD)", 90, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            ' The row button column is the only one with Full permission and True in the seventh
            ' slot, and it is pinned to the right edge with a ">>" caption and a width of 29.
            Grid_Columns.EditTaxCharityContributionButton = New GridColumn("GRID_EDITTAXCHARITYCONTRIBUTIONBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Full, True, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The Grid is created last because it receives GetType(Grid_Columns), so every shared
            ' column property above is already assigned when it is built.
            Grid = New Grid(NameOf(Grid), GetType(Grid_Columns), Common.DAL.Silos.TaxCharityContribution_List.Fields.TAXCHARITYCONTRIBUTIONID, PermissionType.Full, False, False, False, False, False, False, "TDO Submissions", False, Nothing, Nothing, Nothing, False, True)
        End Sub

        ''' <summary>
        ''' The configuration passed to the constructor is kept here.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Property HeaderPanelTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
        Property HeaderPanelSubTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' Unlike the other two header labels, this one is not created in the constructor, so it
        ''' stays Nothing in this class.
        ''' </summary>
        Property HeaderPanelUserInfoLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' A nullable integer that already holds a fixed value, unlike the other state properties,
        ''' which start as Nothing.
        ''' </summary>
        Property AppScreenID As Integer? = 4964

        Property MainCancelButton As Button
        Property Main_AddTaxCharityContributionButton As Button

        ''' <summary>
        ''' Nullable Booleans give three states, so Nothing (not yet known) stays distinct from
        ''' False.
        ''' </summary>
        Property HasTaxCharityContribution As Boolean? = Nothing
        Property IsNotValidNationality As Boolean? = Nothing

        ''' <summary>
        ''' Both TaxReturnID properties start unset; this one belongs to the class, while
        ''' Grid_Columns.TaxReturnID is a column definition.
        ''' </summary>
        Property TaxReturnID As Integer? = Nothing
        Property TaxReturnStatusID_IsFinal As Boolean? = Nothing

        Property VersionNo As Integer? = Nothing

        ''' <summary>
        ''' The members are Shared, so all Fields instances see one set of column objects, and
        ''' constructing a second Fields replaces the columns seen by any earlier instance.
        ''' </summary>
        Friend Structure Grid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            Public Shared Property TaxCharityContributionID As GridColumn
            Public Shared Property TaxReturnID As GridColumn
            Public Shared Property CharityName As GridColumn
            Public Shared Property CharityShortAddress As GridColumn
            Public Shared Property DonationDate As GridColumn
            Public Shared Property PropertyAcquiredDate As GridColumn
            Public Shared Property CostAmt As GridColumn
            Public Shared Property FairMarketValue As GridColumn
            Public Shared Property EditTaxCharityContributionButton As GridColumn
        End Structure

        ''' <summary>
        ''' Assigned only in the constructor, after the columns it depends on.
        ''' </summary>
        Property Grid As Grid
    End Class
End Namespace
