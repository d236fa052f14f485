' Builds the controls and grid column definitions for a screen that lists and edits sales of
' passive foreign investment holdings on a tax return. The constructor creates the header labels,
' a close button, an add button and a required filter combo box with its label. It then fills
' every shared column property of the nested Grid_Columns structure and builds the Grid last,
' handing it that structure's type rather than the column objects. The nullable state properties
' start as Nothing and are not set here, so other code must assign them before relying on them.
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common
Imports RalnoRo.WinForms.StringFormats
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security
Namespace TaxReturn_PFICSale.Editor
    Public Class Fields
        Implements IFields
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Columns are stored in Shared properties, so each new Fields instance replaces the column
        ''' objects that every other instance and any reader of Grid_Columns sees. Keep the column
        ''' assignments ahead of the Grid construction, because the grid receives only
        ''' GetType(Grid_Columns).
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)
            Me._cfg = configuration

            ' Only the title gets a fixed caption; the yellow subtitle is created without one,
            ' leaving its text to be set elsewhere.
            HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Passive Foreign Investment Sale Details"}
            HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

            MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
            ' The add button is flagged as a data action and tied to the "TDO Submissions"
            ' security group. That same group string is given to every editable column, the edit
            ' button column and the grid itself.
            Main_AddTaxPFICSaleButton = New Button With {.Caption = "&Add PFIC Sale", .Name = "AddTaxPFICSale", .Height = 23, .IsDataAction = True}
            Main_AddTaxPFICSaleButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' The filter combo is marked required and as a filter. Both it and its label get a
            ' read-only design permission, and the label's caption carries the asterisk that marks
            ' it as required.
            Main_TaxPFICIDFilterComboBox = New ComboBox With {.Name = "Main_TaxPFICIDFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23}
            Main_TaxPFICIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.[ReadOnly]
            Main_TaxPFICIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .Caption = "PFIC: *"}
            Main_TaxPFICIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.[ReadOnly]

            ' All six bookkeeping columns below are hidden Text columns with default width, except
            ' the error button column, which is 21 wide and pinned left.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The three identifier columns are hidden Decimal columns named from
            ' TaxPFICSale_List.Fields, so their names follow the list's field constants rather
            ' than literal strings.
            Grid_Columns.TaxPFICID = New GridColumn(TaxPFICSale_List.Fields.TAXPFICID, ColumnType.Decimal, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TaxPFICSaleID = New GridColumn(TaxPFICSale_List.Fields.TAXPFICSALEID, ColumnType.Decimal, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TaxReturnID = New GridColumn(TaxPFICSale_List.Fields.TAXRETURNID, ColumnType.Decimal, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Headers use vbCrLf to split over two lines. The first pattern shows up to three
            ' decimals and drops trailing zeros: 1234.5 becomes "1,234.5". The commas between
            ' placeholders turn on group separators.
            Grid_Columns.SaleNoOfUnits = New GridColumn(TaxPFICSale_List.Fields.SALENOOFUNITS, ColumnType.Decimal, "Units" & vbCrLf & "Sold", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Editable, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
            ' This text column fills the numeric slot that every other column leaves as Nothing,
            ' and it passes no width, unlike its neighbours, which use 90.
            Grid_Columns.SoldInFull_YNAnswerName = New GridColumn(TaxPFICSale_List.Fields.SOLDINFULL_YNANSWERNAME, ColumnType.Text, "Entire" & vbCrLf & "Account Sold?", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Editable, False, False, False, False, 15, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The sale date is declared as a Text column but still carries "dd MMM yyyy" in both
            ' format slots and is centred, unlike the right-aligned numeric columns.
            Grid_Columns.SaleDate = New GridColumn(TaxPFICSale_List.Fields.SALEDATE, ColumnType.Text, "Date" & vbCrLf & "Units Sold", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Editable, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
            ' The ".00" ending always shows two decimals, so 1234.5 becomes "1,234.50", and "n2"
            ' likewise rounds to two places. The purchase value column below uses the same
            ' formats.
            Grid_Columns.SaleValue = New GridColumn(TaxPFICSale_List.Fields.SALEVALUE, ColumnType.Decimal, "Sold Units" & vbCrLf & "Value", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Editable, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            Grid_Columns.PurchaseValue = New GridColumn(TaxPFICSale_List.Fields.PURCHASEVALUE, ColumnType.Decimal, "Purchased" & vbCrLf & "Units Value", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Editable, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            ' The edit button column is pinned right, 29 wide and read-only. It is the only column
            ' that passes True in the first of the four Boolean slots.
            Grid_Columns.EditTaxPFICSaleButton = New GridColumn("GRID_EDITTAXPFICSALEBUTTON", ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.[ReadOnly], True, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' TAXPFICSALEID is passed as the grid's key field, so each row is identified by its
            ' sale ID. That hidden column must stay in Grid_Columns for the key to match a defined
            ' column.
            Grid = New Grid(
                "Grid",
                GetType(Grid_Columns),
                TaxPFICSale_List.Fields.TAXPFICSALEID,
                PermissionType.[ReadOnly],
                False, False, False, False, False, False,
                "TDO Submissions",
                False,
                Nothing, Nothing, Nothing,
                False, True
            )
        End Sub


#Region " *** Header Panel Fields"

        Public Property HeaderPanelTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel

#End Region

#Region " *** Main Screen Fields"

        Public Property HeaderPanelUserInfoLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
        ''' <summary>
        ''' The screen identifier defaults to a fixed number instead of Nothing, unlike the other
        ''' nullable properties here.
        ''' </summary>
        Public Property AppScreenID As Integer? = 5006
        Public Property MainCancelButton As Button
        Public Property Main_AddTaxPFICSaleButton As Button
        Public Property Main_TaxPFICIDFilterComboBox As ComboBox
        Public Property Main_TaxPFICIDFilterComboBox_Label As Label
        ''' <summary>
        ''' These nullable flags use Nothing to mean not yet known, as distinct from False. Code
        ''' that reads them must handle all three states.
        ''' </summary>
        Public Property HasTaxPFICSale As Boolean? = Nothing
        Public Property IsNotValidNationality As Boolean? = Nothing
        ''' <summary>
        ''' The tax return this screen works on. The grid's hidden TaxReturnID column is separate
        ''' from this property.
        ''' </summary>
        Public Property TaxReturnID As Integer? = Nothing
        Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing


        ''' <summary>
        ''' Assigned once at the end of the constructor; Nothing until then.
        ''' </summary>
        Public Property Grid As Grid

        ''' <summary>
        ''' The structure holds only Shared properties, so it acts as a named catalogue of columns
        ''' rather than a value type with per-instance data. The grid reads it by type, and being
        ''' Friend, it is visible only inside this assembly.
        ''' </summary>
        Friend Structure Grid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            Public Shared Property TaxPFICID As GridColumn
            Public Shared Property TaxPFICSaleID As GridColumn
            Public Shared Property TaxReturnID As GridColumn
            Public Shared Property SaleNoOfUnits As GridColumn
            Public Shared Property SoldInFull_YNAnswerName As GridColumn
            Public Shared Property SaleDate As GridColumn
            Public Shared Property SaleValue As GridColumn
            Public Shared Property PurchaseValue As GridColumn
            Public Shared Property EditTaxPFICSaleButton As GridColumn
        End Structure

#End Region

    End Class
End Namespace
