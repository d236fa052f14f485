' Builds the controls for a screen that lists non-US self-employment expenses: header labels, a
' close button, an add button, a business filter combo box and a grid whose columns are defined in
' the nested Grid_Columns structure. The constructor creates every control and column, and then
' the grid, which receives the column structure's type, so all column properties must be assigned
' before that last call. Because the column properties are Shared, each new Fields instance
' replaces the column objects seen by every other instance. The nullable flags and TaxReturnID
' start unset and are left for other editor code to fill and read.
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Silos
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports Telerik.WinControls.UI
Imports TELRAREL.Common.Entities.General
Imports TELRAREL.Common.Entities.TaxReturn.Sections
Namespace TaxReturn_NonUSSelfEmploymentExpense.Editor

''' <summary>
''' Implements IFields, so the three header labels are reachable through that interface as well as
''' through this class.
''' </summary>
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

#Region "Properties"

    ''' <summary>
    ''' Set once from the constructor argument and read-only afterwards.
    ''' </summary>
    Private ReadOnly _cfg As Configuration


#End Region

#Region "Fields"

    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label _
        Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel


    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label _
        Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel

    Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label _
        Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

    ''' <summary>
    ''' The property initializer runs before the constructor body, so the screen id already holds
    ''' 4930 when construction starts, and callers may overwrite it later.
    ''' </summary>
    Public Property AppScreenID As Integer? = 4930

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Order matters here: columns are assigned first and the Grid is built last from
    ''' GetType(Grid_Columns).
    ''' </summary>
    Public Sub New(configuration As Configuration)

        _cfg = configuration

        Me.HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Non-US Self-Employment Expenses"
        }

        ' The subtitle gets no caption here, so it shows empty until something assigns one.
        Me.HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
            .ForeColor = System.Drawing.Color.Yellow
        }

        ' DefaultTabStop is False, so the close button is not given a default tab stop.
        Dim _MainCancelButton As New RalnoRo.WinForms.Controls.Buttons.Button() With {.Name = "CancelButton", .Caption = "&Close"}
        _MainCancelButton.Height = 29
        _MainCancelButton.DefaultTabStop = False
        Me.MainCancelButton = _MainCancelButton

        ' IsDataAction marks this button as a data action, and its security group is set through
        ' the property after assignment, which touches the same button object.
        Dim _Main_AddTaxSelfEmploymentExpense_NonUSButton As New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "&Add Self-Employment Expense", .Name = "AddTaxSelfEmploymentExpense_NonUS"}
        _Main_AddTaxSelfEmploymentExpense_NonUSButton.Height = 23
        _Main_AddTaxSelfEmploymentExpense_NonUSButton.IsDataAction = True
        Me.Main_AddTaxSelfEmploymentExpense_NonUSButton = _Main_AddTaxSelfEmploymentExpense_NonUSButton
        Me.Main_AddTaxSelfEmploymentExpense_NonUSButton.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' Marked as a filter control, with NoAccess as its design permission.
        Dim _Main_TaxSelfEmploymentIDFilterComboBox As New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "Main_TaxSelfEmploymentIDFilterComboBox"}
        _Main_TaxSelfEmploymentIDFilterComboBox.IsFilter = True
        _Main_TaxSelfEmploymentIDFilterComboBox.Height = 23
        Me.Main_TaxSelfEmploymentIDFilterComboBox = _Main_TaxSelfEmploymentIDFilterComboBox
        Me.Main_TaxSelfEmploymentIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.NoAccess


        ' The label receives the same NoAccess design permission as the combo box it describes, so
        ' both carry the same permission setting.
        Dim _Main_TaxSelfEmploymentIDFilterComboBox_Label As New RalnoRo.WinForms.Controls.Labels.Label
        _Main_TaxSelfEmploymentIDFilterComboBox_Label.IsFilterLabel = True
        _Main_TaxSelfEmploymentIDFilterComboBox_Label.Caption = "Self Employment Business:"
        Me.Main_TaxSelfEmploymentIDFilterComboBox_Label = _Main_TaxSelfEmploymentIDFilterComboBox_Label
        Me.Main_TaxSelfEmploymentIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.NoAccess

        ' Status columns are read-only text with no caption or width given, unlike the visible
        ' data columns below.
        Grid_Columns.COLUMN_ISVALID = New Controls.Grids.GridColumn("COLUMN_ISVALID", Grids.ColumnType.ReadOnlyText)
        Grid_Columns.COLUMN_HASCHANGED = New Controls.Grids.GridColumn("COLUMN_HASCHANGED", Grids.ColumnType.ReadOnlyText)

        Grid_Columns.COLUMN_ISDELETED = New Controls.Grids.GridColumn("COLUMN_ISDELETED", Grids.ColumnType.ReadOnlyText)

        Grid_Columns.COLUMN_ERRORFLAG = New Controls.Grids.GridColumn("COLUMN_ERRORFLAG", Grids.ColumnType.ReadOnlyText)

        ' The error button column is the only status column given a width (21) and a pin position,
        ' pinned left.
        Grid_Columns.COLUMN_ERRORBUTTON = New Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", Grids.ColumnType.ReadOnlyText,, 21, PinnedColumnPosition.Left)

        Grid_Columns.COLUMN_ERRORTEXT = New Controls.Grids.GridColumn("COLUMN_ERRORTEXT", Grids.ColumnType.ReadOnlyText)


        ' The id columns are keyed by the list's field-name constants, which lets the grid bind
        ' them to the matching data fields; no caption or width is passed.
        Grid_Columns.TaxReturnID = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxSelfEmploymentExpense_NonUSList.Fields.TAXRETURNID, Grids.ColumnType.NumericUpDown)
        Grid_Columns.TaxSelfEmploymentExpenseID = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxSelfEmploymentExpense_NonUSList.Fields.TAXSELFEMPLOYMENTEXPENSEID, Grids.ColumnType.NumericUpDown)
        Grid_Columns.TaxSelfEmploymentID = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxSelfEmploymentExpense_NonUSList.Fields.TAXSELFEMPLOYMENTID, Grids.ColumnType.NumericUpDown)

        ' Chr(13) & Chr(10) is a carriage return and line feed pair, which splits the header over
        ' two lines ("Self Employment" above "Business"), and this column is given a width of 100.
        Grid_Columns.BusinessName = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxSelfEmploymentExpense_NonUSList.Fields.BUSINESSNAME, Grids.ColumnType.ReadOnlyText, "Self Employment" & Chr(13) & Chr(10) & "Business", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,,,,, 100, Nothing, Nothing, "TDO Submissions")

        Grid_Columns.CompositeExpenseText = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxSelfEmploymentExpense_NonUSList.Fields.COMPOSITEEXPENSETEXT, Grids.ColumnType.ReadOnlyText, "Expense Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,,,,, 58, Nothing, Nothing, "TDO Submissions")
        ' The two 5-wide separator columns frame the currency code and the amount as one visual
        ' group.
        Grid_Columns.PreSeparator117204 = New Controls.Grids.GridColumn("PreSeparator117204", Grids.ColumnType.Separator,, 5, PinnedColumnPosition.None, PermissionType.ReadOnly)
        ' An empty caption with right alignment lets the currency code sit flush against the
        ' amount column that follows.
        Grid_Columns.CurrencyCode = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxSelfEmploymentExpense_NonUSList.Fields.CURRENCYCODE, Grids.ColumnType.ReadOnlyText, "", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,,,,, 3, Nothing, Nothing, "TDO Submissions",,,,, ContentAlignment.MiddleRight)
        ' The "n2" format is the .NET numeric format with group separators and two decimals, so
        ' 1234.5 shows as 1,234.50 in an en-US culture.
        Grid_Columns.ExpenseAmt = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxSelfEmploymentExpense_NonUSList.Fields.EXPENSEAMT, Grids.ColumnType.NumericUpDown, "Expense" & Chr(13) & Chr(10) & "Amt", 90, PinnedColumnPosition.None, PermissionType.ReadOnly,,,,,,,, "TDO Submissions",,,,, ContentAlignment.MiddleRight,,,, "#####,###,###,###,##0.00", "n2")
        Grid_Columns.PostSeparator117199 = New Controls.Grids.GridColumn("PostSeparator117199", Grids.ColumnType.Separator,, 5, PinnedColumnPosition.None, PermissionType.ReadOnly)
        Grid_Columns.ExchangeRateText = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxSelfEmploymentExpense_NonUSList.Fields.EXCHANGERATETEXT, Grids.ColumnType.ReadOnlyText, "Exchange" & Chr(13) & Chr(10) & "Rate", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,,,,, 79, Nothing, Nothing, "TDO Submissions")

        ' Unlike ExpenseAmt, this column adds a Sum summary with the same mask, so rows of 100.00
        ' and 250.50 summarise as 350.50.
        Grid_Columns.USDExpenseAmt = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxSelfEmploymentExpense_NonUSList.Fields.USDEXPENSEAMT, Grids.ColumnType.NumericUpDown, "USD" & Chr(13) & Chr(10) & "Expense Amt", 90, PinnedColumnPosition.None, PermissionType.ReadOnly,,,,,,,, "TDO Submissions", Controls.Grids.ColumnSummaryType.Sum, "#####,###,###,###,##0.00",,, ContentAlignment.MiddleRight,,,, "#####,###,###,###,##0.00", "n2")


        ' Built exactly like USDExpenseAmt, including the Sum summary, so the two totals line up
        ' for comparison.
        Grid_Columns.PriorYearExpenseAmtUSD = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TaxSelfEmploymentExpense_NonUSList.Fields.PRIORYEAREXPENSEAMTUSD, Grids.ColumnType.NumericUpDown, "Prior Year" & Chr(13) & Chr(10) & "USD Expense Amt", 90, PinnedColumnPosition.None, PermissionType.ReadOnly,,,,,,,, "TDO Submissions", Controls.Grids.ColumnSummaryType.Sum, "#####,###,###,###,##0.00",,, ContentAlignment.MiddleRight,,,, "#####,###,###,###,##0.00", "n2")

        ' The caption is two '>' characters, the column is 29 wide and pinned right, and it uses
        ' the "TDO Submissions" security group like the data columns.
        Grid_Columns.EditTaxSelfEmploymentExpense_NonUSButton = New Controls.Grids.GridColumn("GRID_EDITTAXSELFEMPLOYMENTEXPENSE_NONUSBUTTON", Grids.ColumnType.Button, Chr(62) & Chr(62), 29, PinnedColumnPosition.Right, PermissionType.NoAccess, True,,,,,,, "TDO Submissions")

        ' The key field is TAXSELFEMPLOYMENTEXPENSEID, so grid rows are identified by expense id
        ' rather than by the return or business id.
        Grid = New Grids.Grid("Grid", GetType(Grid_Columns), TELRAREL.Common.DAL.Silos.TaxSelfEmploymentExpense_NonUSList.Fields.TAXSELFEMPLOYMENTEXPENSEID, PermissionType.NoAccess, False, False, False, False, False, False, "TDO Submissions", False, Nothing, Nothing, Nothing, False, True)

    End Sub


#End Region
#Region "Fields"

    ''' <summary>
    ''' These Booleans are nullable and start as Nothing, so readers must treat unset separately
    ''' from False.
    ''' </summary>
    Public Property HasProformaData As Boolean? = Nothing

    Public Property HasTaxSelfEmploymentExpense_NonUS As Boolean? = Nothing

    Public Property IsNotValidNationality As Boolean? = Nothing

    ''' <summary>
    ''' Also starts as Nothing, so a consumer cannot assume a return id is present.
    ''' </summary>
    Public Property TaxReturnID As Integer? = Nothing
    Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing

#End Region


#Region "GridColumns"

    ''' <summary>
    ''' Every control property in this region is assigned in the constructor, not by an initializer.
    ''' </summary>
    Public Property MainCancelButton As Controls.Buttons.Button

    Public Property Main_AddTaxSelfEmploymentExpense_NonUSButton As Controls.Buttons.Button

    Public Property Main_TaxSelfEmploymentIDFilterComboBox As Controls.ComboBoxes.ComboBox
    Public Property Main_TaxSelfEmploymentIDFilterComboBox_Label As Controls.Labels.Label



    Public Property Grid As RalnoRo.WinForms.Controls.Grids.Grid

    ''' <summary>
    ''' Holds only Shared column properties, so it serves as a single shared set of column
    ''' definitions that the grid reads by type.
    ''' </summary>
    Friend Structure Grid_Columns

        Public Shared Property COLUMN_ISVALID As Controls.Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As Controls.Grids.GridColumn

        Public Shared Property COLUMN_ISDELETED As Controls.Grids.GridColumn

        Public Shared Property COLUMN_ERRORFLAG As Controls.Grids.GridColumn

        Public Shared Property COLUMN_ERRORBUTTON As Controls.Grids.GridColumn

        Public Shared Property COLUMN_ERRORTEXT As Controls.Grids.GridColumn


        ''' <summary>
        ''' Each id column is defined but gets no caption, unlike the captioned data columns that
        ''' follow.
        ''' </summary>
        Public Shared Property TaxReturnID As Controls.Grids.GridColumn
        Public Shared Property TaxSelfEmploymentExpenseID As Controls.Grids.GridColumn
        Public Shared Property TaxSelfEmploymentID As Controls.Grids.GridColumn

        Public Shared Property BusinessName As Controls.Grids.GridColumn

        Public Shared Property CompositeExpenseText As Controls.Grids.GridColumn
        Public Shared Property PreSeparator117204 As Controls.Grids.GridColumn
        Public Shared Property CurrencyCode As Controls.Grids.GridColumn
        Public Shared Property ExpenseAmt As Controls.Grids.GridColumn
        Public Shared Property PostSeparator117199 As Controls.Grids.GridColumn
        Public Shared Property ExchangeRateText As Controls.Grids.GridColumn

        Public Shared Property USDExpenseAmt As Controls.Grids.GridColumn


        ''' <summary>
        ''' Summed in the same way as USDExpenseAmt.
        ''' </summary>
        Public Shared Property PriorYearExpenseAmtUSD As Controls.Grids.GridColumn

        ''' <summary>
        ''' This is the only Button-type column, and its internal name is a literal string rather
        ''' than a list field constant.
        ''' </summary>
        Public Shared Property EditTaxSelfEmploymentExpense_NonUSButton As Controls.Grids.GridColumn

    End Structure

#End Region


End Class
End Namespace
