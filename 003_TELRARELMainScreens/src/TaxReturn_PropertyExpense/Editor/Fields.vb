' Builds the controls and grid columns for a rental expense list screen: header labels, a close
' button, an add button, a rental-property filter combo box with its label, and a grid keyed on
' the expense ID. All setup happens in the constructor. It stores the configuration, creates the
' controls, fills the shared Grid_Columns properties, and then builds the Grid from the
' Grid_Columns type. Because those column properties are Shared, each new Fields instance replaces
' the column objects set by any earlier instance. The add button, the visible columns and the grid
' all name the "TDO Submissions" security group.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.Base
Imports TELRAREL.Common.DAL.Silos

Namespace TaxReturn_PropertyExpense.Editor
''' <summary>
''' Holds one screen's controls and grid definition, exposed through IFields. The nullable state
''' properties start as Nothing and are not set anywhere in this class.
''' </summary>
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Set once in the constructor and never reassigned, since it is ReadOnly.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#Region " CONSTRUCTOR "
    ''' <summary>
    ''' The order matters only at the end. Every Grid_Columns property is assigned before the Grid
    ''' is constructed, so the Grid receives the Grid_Columns type only after all its shared
    ''' properties hold columns.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        _cfg = configuration

        ' The title gets a fixed caption. The subtitle below gets only font and colour, so its
        ' text must come from elsewhere. HeaderPanelUserInfoLabel is not created here and stays
        ' Nothing.
        Me.HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Drawing.Color.White, .Caption = "Rental Expenses"}
        Me.HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Drawing.Color.Yellow}

#Region "Command Buttons"

        Dim Cancel As New Button With {.Name = "CancelButton", .Caption = "&Close",
                                         .Height = 29, .DefaultTabStop = False}
        ' The local is created first and then handed to the property, so the caller sees the same
        ' instance that was configured.
        Me.MainCancelButton = Cancel

        Dim Main_Add As New Button With {.Caption = "&Add Rental Expense",
                                        .Name = "AddTaxPropertyExpense",
                                        .Height = 23}
        Main_Add.IsDataAction = True
        Me.Main_AddTaxPropertyExpenseButton = Main_Add
        ' Permissions are set through the property after assignment, which reaches the same Button
        ' object as Main_Add.
        Me.Main_AddTaxPropertyExpenseButton.ControlPermissions.SecurityGroup = "TDO Submissions"

#End Region

#Region "Screen Filters"
        ' IsFilter marks this combo box as a screen filter rather than a data entry field. It gets
        ' no items or data source here.
        Dim Main_TaxPropertyIDFilterComboBox As New ComboBox With {.Name = "Main_TaxPropertyIDFilterComboBox",
                                            .IsFilter = True,
                                            .Height = 23}

        Me.Main_TaxPropertyIDFilterComboBox = Main_TaxPropertyIDFilterComboBox
        ' Both the filter and its label use View as their design permission, so they are governed
        ' as a pair.
        Me.Main_TaxPropertyIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.View


        Dim Main_TaxPropertyIDFilterComboBox_Label As New Label With {.IsFilterLabel = True, .Caption = "Rental Property:"}

        Me.Main_TaxPropertyIDFilterComboBox_Label = Main_TaxPropertyIDFilterComboBox_Label
        Me.Main_TaxPropertyIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.View

#End Region

#Region "Grid Columns"
        ' These six bookkeeping columns share an identical definition: Text type,
        ' PermissionType.Hidden, no caption and left alignment. They differ only in name, except
        ' COLUMN_ERRORBUTTON, which also gets 21 and is pinned to the left.
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden,
            False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden,
            False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden,
            False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden,
            False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Pinning this column left keeps it in the left-pinned group along with
        ' PropertyShortAddress and the first separator.
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden,
            False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden,
            False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The grid key is the expense ID, which is passed again to the Grid constructor below. The
        ' ID columns use the TaxPropertyExpense_List field names, so they bind by those names, and
        ' they are hidden with PermissionType.Hidden.
        Grid_Columns.TaxPropertyExpenseID = New GridColumn(TaxPropertyExpense_List.Fields.TAXPROPERTYEXPENSEID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden,
            False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Grid_Columns.TaxPropertyID = New GridColumn(TaxPropertyExpense_List.Fields.TAXPROPERTYID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden,
            False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Grid_Columns.TaxReturnID = New GridColumn(TaxPropertyExpense_List.Fields.TAXRETURNID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden,
            False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The first visible column. It is pinned left and is ViewChange under "TDO Submissions",
        ' so it stays in view while the unpinned columns scroll.
        Grid_Columns.PropertyShortAddress = New GridColumn(TaxPropertyExpense_List.Fields.PROPERTYSHORTADDRESS, ColumnType.Text, "Rental Property", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.ViewChange,
            False, False, False, False, 129, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' A Separator-type column of 5, pinned left to match the address column before it. Its
        ' numeric name suffix is only an identifier.
        Grid_Columns.PostSeparator116757 = New GridColumn("PostSeparator116757", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.ViewChange,
            False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Grid_Columns.CompositeExpenseText = New GridColumn(TaxPropertyExpense_List.Fields.COMPOSITEEXPENSETEXT, ColumnType.Text, "Expense Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ViewChange,
            False, False, False, False, 58, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The header is an empty string rather than Nothing. Right alignment makes the code sit
        ' flush against the amount column that follows.
        Grid_Columns.CurrencyCode = New GridColumn(TaxPropertyExpense_List.Fields.CURRENCYCODE, ColumnType.Text, "", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ViewChange,
            False, False, False, False, 3, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Both format arguments give two decimal places. For example, 12345.6 appears as 12,345.60
        ' under the pattern, and as 12,345.60 with "n2" in the usual .NET numeric formatting.
        Grid_Columns.ExpenseAmt = New GridColumn(TaxPropertyExpense_List.Fields.EXPENSEAMT, ColumnType.Numeric, "Expense Amt", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ViewChange,
            False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight,
            Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)

        Grid_Columns.PostSeparator116744 = New GridColumn("PostSeparator116744", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ViewChange,
            False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' vbCrLf splits the header text over two lines, "Exchange" and "Rate". The USD and
        ' prior-year headers below use the same device.
        Grid_Columns.ExchangeRateText = New GridColumn(TaxPropertyExpense_List.Fields.EXCHANGERATETEXT, ColumnType.Text, "Exchange" & vbCrLf & "Rate", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ViewChange,
            False, False, False, False, 79, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' This is the only column with ColumnSummaryType.Sum. It passes the same two-decimal
        ' pattern for its summary, so a total such as 1500 appears as 1,500.00.
        Grid_Columns.USDExpenseAmt = New GridColumn(TaxPropertyExpense_List.Fields.USDEXPENSEAMT, ColumnType.Numeric, "USD" & vbCrLf & "Expense Amt", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ViewChange,
            False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.Sum, "#####,###,###,###,##0.00", False, Nothing, ContentAlignment.MiddleRight,
            Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)

        ' Same formatting as the other amount columns, but with no summary. Only the current-year
        ' USD amount is totalled.
        Grid_Columns.PriorYearExpenseAmtUSD = New GridColumn(TaxPropertyExpense_List.Fields.PRIORYEAREXPENSEAMTUSD, ColumnType.Numeric, "Prior Year" & vbCrLf & "USD Expense Amt", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ViewChange,
            False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight,
            Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)

        ' A Command column with ">>" as its text, pinned right at 29. It is the only column whose
        ' first Boolean argument is True, and its permission is View rather than ViewChange.
        Grid_Columns.EditTaxPropertyExpenseButton = New GridColumn("GRID_EDITTAXPROPERTYEXPENSEBUTTON", ColumnType.Command, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.View,
            True, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
#End Region

        ' The Grid receives the Grid_Columns type rather than the individual columns, along with
        ' the expense ID field as its key. It names the same "TDO Submissions" group as the
        ' columns.
        Me.Grid = New Grid("Grid", GetType(Grid_Columns), TaxPropertyExpense_List.Fields.TAXPROPERTYEXPENSEID, PermissionType.View,
                           False, False, False, False, False, False, "TDO Submissions", False, Nothing, Nothing, Nothing, False, True)

    End Sub
#End Region

#Region " FIELD PROPERTIES "
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
    ''' <summary>
    ''' The initializer runs before the constructor body, so the value is already present when the
    ''' constructor starts. Nothing in this class changes it.
    ''' </summary>
    Public Property AppScreenID As Integer? = 4862


    Public Property MainCancelButton As Button
    Public Property Main_AddTaxPropertyExpenseButton As Button
    Public Property Main_TaxPropertyIDFilterComboBox As ComboBox
    Public Property Main_TaxPropertyIDFilterComboBox_Label As Label


    ''' <summary>
    ''' Nullable Booleans allow three states, and Nothing stays distinct from False. These
    ''' properties are not read or written inside this class.
    ''' </summary>
    Public Property HasProformaData As Boolean? = Nothing
    Public Property HasTaxPropertyExpense As Boolean? = Nothing
    Public Property IsNotValidNationality As Boolean? = Nothing

    ''' <summary>
    ''' This is a separate instance property from the Grid_Columns.TaxReturnID column, even though
    ''' the two share a name.
    ''' </summary>
    Public Property TaxReturnID As Integer? = Nothing
    Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing

    Public Property Grid As Grid
#End Region

    ''' <summary>
    ''' Shared properties belong to the type, not to a Fields instance. Every constructor call
    ''' overwrites them, so two screens open at once share the same column objects. Only code within
    ''' the same assembly can reach this type, because it is Friend.
    ''' </summary>
    Friend Structure Grid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property TaxPropertyExpenseID As GridColumn
        Public Shared Property TaxPropertyID As GridColumn
        Public Shared Property TaxReturnID As GridColumn

        Public Shared Property PropertyShortAddress As GridColumn

        Public Shared Property PostSeparator116757 As GridColumn

        Public Shared Property CompositeExpenseText As GridColumn

        Public Shared Property CurrencyCode As GridColumn

        Public Shared Property ExpenseAmt As GridColumn

        Public Shared Property PostSeparator116744 As GridColumn

        Public Shared Property ExchangeRateText As GridColumn

        Public Shared Property USDExpenseAmt As GridColumn

        Public Shared Property PriorYearExpenseAmtUSD As GridColumn

        ''' <summary>
        ''' The last declared property, matching the last column the constructor assigns.
        ''' </summary>
        Public Shared Property EditTaxPropertyExpenseButton As GridColumn

    End Structure


End Class


End Namespace
