' Builds the controls and grid column definitions for an editor screen that lists the non-US
' employers of a tax return. The constructor creates the title and subtitle labels, the Save,
' Close and Add Employer buttons, and three labelled combo boxes. It then fills the shared column
' slots of Grid_Columns and creates the Grid last, passing it that structure's type and the
' employer-ID key name. Most interactive pieces share one security group string, while the
' nullable state properties start as Nothing and are not set here. Because the columns live in
' Shared properties, each new instance replaces the column objects for every instance.
Option Explicit On
Option Strict On
Option Infer Off

Imports RalnoRo
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Data
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports Telerik.WinControls.UI
Imports ReportField_PropName = TELRAREL.Common.DAL.Silos.Reports_SQL.Report_TaxpayerMultipleYears.Fields
Imports TaxReturnField_PropName = TELRAREL.Common.DAL.Silos.TaxReturn.Fields

Namespace TaxReturn_NonUSEmployment.Editor
    ''' <summary>
    ''' Only the three header labels are bound to IFields through Implements clauses; every other
    ''' control and state value is a plain public property that callers reach through this class
    ''' directly.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Holds the configuration passed to the constructor; being ReadOnly, it can only be
        ''' assigned there.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Property HeaderPanelTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' Unlike the title and subtitle, this label is not created in the constructor, so it stays
        ''' Nothing until a caller assigns one.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
        ''' <summary>
        ''' Starts at a fixed screen number rather than Nothing, unlike the other nullable
        ''' properties; being nullable, it can still be cleared or replaced by a caller.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4888
        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button
        Public Property Main_AddTaxEmployerButton As Button
        ''' <summary>
        ''' These four nullable values start as Nothing so that an unset state can be told apart
        ''' from False or zero; the constructor never assigns them.
        ''' </summary>
        Public Property HasTaxEmployer As Boolean? = Nothing
        Public Property IsNotValidNationality As Boolean? = Nothing
        Public Property TaxReturnID As Integer? = Nothing
        Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
        ''' <summary>
        ''' Each combo box has a matching _Label property, and the constructor creates both of each
        ''' pair and gives both the same security group.
        ''' </summary>
        Public Property NonUSEmploymentStockOptionFileYNAnswerIDComboBox_Label As Label
        Public Property NonUSEmploymentStockOptionFileYNAnswerIDComboBox As ComboBox
        Public Property NonUSEmploymentStockOptionYNAnswerIDComboBox_Label As Label
        Public Property NonUSEmploymentStockOptionYNAnswerIDComboBox As ComboBox
        Public Property NonUSEmploymentYNAnswerIDComboBox_Label As Label
        Public Property NonUSEmploymentYNAnswerIDComboBox As ComboBox
        Public Property Grid As Grid

        ''' <summary>
        ''' Builds everything in a fixed order: header labels, buttons, combo boxes, grid columns
        ''' and finally the Grid, which comes after all its column slots are filled.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration
            ' The title and subtitle differ only in the first GetFont argument (14 against 12) and
            ' in colour; only the title gets a caption here, so the subtitle text is left for
            ' later.
            HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Non-US Employment"}
            HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

            ' Close is the only button with neither IsDataAction nor a security group, while Save
            ' and Add Employer set both; Save and Close share a height of 29 and both turn off
            ' DefaultTabStop.
            MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
            MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Add Employer is 23 high, matching the combo boxes rather than the other two buttons,
            ' and unlike them it keeps its default tab stop.
            Main_AddTaxEmployerButton = New Button With {.Caption = "&Add Employer", .Name = "AddTaxEmployer", .Height = 23, .IsDataAction = True}
            Main_AddTaxEmployerButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' All three combo boxes follow one pattern: a Name equal to the property name, height
            ' 23, the shared security group and a design permission of Invisible; their labels get
            ' only a caption and the group.
            NonUSEmploymentStockOptionFileYNAnswerIDComboBox = New ComboBox With {.Name = "NonUSEmploymentStockOptionFileYNAnswerIDComboBox", .Height = 23}
            NonUSEmploymentStockOptionFileYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            NonUSEmploymentStockOptionFileYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Invisible
            NonUSEmploymentStockOptionFileYNAnswerIDComboBox_Label = New Label With {.Caption = "Non-US Equity-based Compensation Statements?:"}
            NonUSEmploymentStockOptionFileYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            NonUSEmploymentStockOptionYNAnswerIDComboBox = New ComboBox With {.Name = "NonUSEmploymentStockOptionYNAnswerIDComboBox", .Height = 23}
            NonUSEmploymentStockOptionYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            NonUSEmploymentStockOptionYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Invisible
            NonUSEmploymentStockOptionYNAnswerIDComboBox_Label = New Label With {.Caption = "Non-US Equity-based Compensation Received?:"}
            NonUSEmploymentStockOptionYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            NonUSEmploymentYNAnswerIDComboBox = New ComboBox With {.Name = "NonUSEmploymentYNAnswerIDComboBox", .Height = 23}
            NonUSEmploymentYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            NonUSEmploymentYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Invisible
            NonUSEmploymentYNAnswerIDComboBox_Label = New Label With {.Caption = "Non-US Employment?:"}
            NonUSEmploymentYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' The six COLUMN_ bookkeeping columns are Text and Hidden and are named by string
            ' literals rather than field constants; COLUMN_ERRORBUTTON differs only by the value
            ' 21 in the fourth argument and by being pinned left.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Data columns take their names from TaxEmployer_List.Fields constants, so changing a
            ' constant there renames the column here; TaxEmployerID, TaxReturnID and
            ' TrafficLightID are Numeric and Hidden.
            Grid_Columns.TaxEmployerID = New GridColumn(TELRAREL.Common.DAL.Silos.TaxEmployer_List.Fields.TAXEMPLOYERID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TaxReturnID = New GridColumn(TELRAREL.Common.DAL.Silos.TaxEmployer_List.Fields.TAXRETURNID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TrafficLightID = New GridColumn(TELRAREL.Common.DAL.Silos.TaxEmployer_List.Fields.TRAFFICLIGHTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The visible text columns carry a header caption and the group string as the
            ' fourteenth argument, and differ mainly in the eleventh argument (25, 100, 50 and
            ' 129).
            Grid_Columns.TSJTypeName = New GridColumn(TELRAREL.Common.DAL.Silos.TaxEmployer_List.Fields.TSJTYPENAME, ColumnType.Text, "Employer of", Nothing, PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 25, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.EmployerName = New GridColumn(TELRAREL.Common.DAL.Silos.TaxEmployer_List.Fields.EMPLOYERNAME, ColumnType.Text, "Employer Name", Nothing, PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 100, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.CompositeEmployerTypeName = New GridColumn(TELRAREL.Common.DAL.Silos.TaxEmployer_List.Fields.COMPOSITEEMPLOYERTYPENAME, ColumnType.Text, "Employer Type", Nothing, PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 50, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.EmployerShortAddress = New GridColumn(TELRAREL.Common.DAL.Silos.TaxEmployer_List.Fields.EMPLOYERSHORTADDRESS, ColumnType.Text, "Employer Address", Nothing, PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 129, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Both date columns pass the .NET custom pattern dd MMM yyyy in two format slots,
            ' giving a two-digit day, an abbreviated month name and a four-digit year, and they
            ' are centred where the other text columns are left-aligned.
            Grid_Columns.EmploymentStartDate = New GridColumn(TELRAREL.Common.DAL.Silos.TaxEmployer_List.Fields.EMPLOYMENTSTARTDATE, ColumnType.Text, "Employment Start Date", 90, PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
            Grid_Columns.EmploymentEndDate = New GridColumn(TELRAREL.Common.DAL.Silos.TaxEmployer_List.Fields.EMPLOYMENTENDDATE, ColumnType.Text, "Employment End Date", 90, PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
            ' Separator columns use ColumnType.Separator and literal names; this one sits between
            ' the employment dates and the amount columns and is not pinned.
            Grid_Columns.PreSeparator117531 = New GridColumn("PreSeparator117531", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.DefaultCurrencyCode = New GridColumn(TELRAREL.Common.DAL.Silos.TaxEmployer_List.Fields.DEFAULTCURRENCYCODE, ColumnType.Text, "", Nothing, PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 3, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The custom pattern forces at least one integer digit and two decimals with grouping,
            ' so 1234567.891 shows as 1,234,567.89 and 0.5 as 0.50 under an en-US culture, and n2
            ' gives the same result; ColumnSummaryType.Sum adds a total in that same pattern, and
            ' the vbCrLf splits the header text across two lines.
            Grid_Columns.USDIncomeAmt = New GridColumn(TELRAREL.Common.DAL.Silos.TaxEmployer_List.Fields.USDINCOMEAMT, ColumnType.Numeric, "USD" & vbCrLf & "Gross Income", 90, PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.Sum, "#####,###,###,###,##0.00", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            Grid_Columns.USDTaxAmt = New GridColumn(TELRAREL.Common.DAL.Silos.TaxEmployer_List.Fields.USDTAXAMT, ColumnType.Numeric, "USD" & vbCrLf & "Tax", 90, PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.Sum, "#####,###,###,###,##0.00", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            ' Working days use n0, so a total of 1234.0 shows as 1,234 with no decimals; like the
            ' two amount columns, this column is summed.
            Grid_Columns.WorkingDays = New GridColumn(TELRAREL.Common.DAL.Silos.TaxEmployer_List.Fields.WORKINGDAYS, ColumnType.Numeric, "US Working" & vbCrLf & "Days", 60, PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' This separator, the status column and the edit button column are the only ones
            ' pinned right, so the three stay together at the right edge.
            Grid_Columns.PreSeparator122501 = New GridColumn("PreSeparator122501", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Right, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.QuestionStatusName = New GridColumn(TELRAREL.Common.DAL.Silos.TaxEmployer_List.Fields.QUESTIONSTATUSNAME, ColumnType.Text, "Status", Nothing, PinnedColumnPosition.Right, PermissionType.Visible, False, False, False, False, 20, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The edit column is the only CommandButton column, the only one with True as its
            ' seventh argument and the only one with PermissionType.Invisible; its name
            ' GRID_EDITTAXEMPLOYERBUTTON differs from the property name, so any lookup by name
            ' must use that string.
            Grid_Columns.EditTaxEmployerButton = New GridColumn("GRID_EDITTAXEMPLOYERBUTTON", ColumnType.CommandButton, ">>", 29, PinnedColumnPosition.Right, PermissionType.Invisible, True, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The key name is the same constant used for the TaxEmployerID column, so the grid's
            ' primary key always refers to a defined, though hidden, column.
            Dim primaryKeyColumnName As String = TELRAREL.Common.DAL.Silos.TaxEmployer_List.Fields.TAXEMPLOYERID
            ' The Grid receives the Grid_Columns type rather than column objects, so the shared
            ' properties above must be assigned before this line if the grid reads them while
            ' being built; the same group string as the other controls is passed.
            Grid = New Grid("Grid", GetType(Grid_Columns), primaryKeyColumnName, PermissionType.Invisible, False, False, True, False, False, False, "TDO Submissions", False, Nothing, Nothing, Nothing, False, True)

        End Sub

        ''' <summary>
        ''' Holds the column definitions only as Shared properties, so the structure is used as a
        ''' type holder and never needs an instance; because the slots are shared, every Fields
        ''' constructor overwrites them for all instances.
        ''' </summary>
        Friend Structure Grid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            ''' <summary>
            ''' Its column name is the constant also used as the grid's primary key name.
            ''' </summary>
            Public Shared Property TaxEmployerID As GridColumn
            Public Shared Property TaxReturnID As GridColumn
            Public Shared Property TrafficLightID As GridColumn
            Public Shared Property TSJTypeName As GridColumn
            Public Shared Property EmployerName As GridColumn
            Public Shared Property CompositeEmployerTypeName As GridColumn
            Public Shared Property EmployerShortAddress As GridColumn
            Public Shared Property EmploymentStartDate As GridColumn
            Public Shared Property EmploymentEndDate As GridColumn
            ''' <summary>
            ''' The two separator properties are named by string literals that match their
            ''' GridColumn names exactly.
            ''' </summary>
            Public Shared Property PreSeparator117531 As GridColumn
            Public Shared Property DefaultCurrencyCode As GridColumn
            Public Shared Property USDIncomeAmt As GridColumn
            Public Shared Property USDTaxAmt As GridColumn
            Public Shared Property WorkingDays As GridColumn
            Public Shared Property PreSeparator122501 As GridColumn
            Public Shared Property QuestionStatusName As GridColumn
            ''' <summary>
            ''' This is the only property whose column name differs from the property name.
            ''' </summary>
            Public Shared Property EditTaxEmployerButton As GridColumn
        End Structure

    End Class
End Namespace
