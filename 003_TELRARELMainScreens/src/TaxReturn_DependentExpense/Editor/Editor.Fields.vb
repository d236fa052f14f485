' Builds, in one constructor pass, the controls of a child care expense editor: header labels,
' Close, Save and two Add buttons, a yes/no combo box with its caption, and two grids, one for
' expense rows and one for provider rows. Each grid's columns are created first and stored in
' Shared properties of a nested structure. Only then is the Grid built from that structure's Type
' plus the name of its key field. Save, both Add buttons, the combo box, its label and every
' visible data column share the single security group "TDO Submissions". The nullable properties
' such as ClientID and TaxReturnID start as Nothing and are filled in elsewhere.
Option Explicit On
Option Strict Off

Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Constants
Imports RalnoRo.WinForms.Enums
Imports Telerik.WinControls.UI
Imports System.ComponentModel
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Options
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Namespace TaxReturn_DependentExpense.Editor
''' <summary>
''' Holds control instances rather than being a control itself: it inherits nothing and only exposes
''' properties. The three header label properties satisfy IFields, and the rest are extra public
''' state for whatever screen code consumes this object.
''' </summary>
Public Class Fields : Implements IFields
    ''' <summary>
    ''' Set once in the constructor; ReadOnly keeps that reference fixed for the life of the
    ''' instance.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Public Property HeaderPanelTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
    ''' <summary>
    ''' The only nullable identifier here with a non-Nothing default, so it is already set when the
    ''' object is created, unlike ClientID and TaxReturnID.
    ''' </summary>
    Public Property AppScreenID As Integer? = 4871
    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button
    Public Property Main_AddTaxDependentExpenseButton As Button
    Public Property Main_AddTaxDependentProviderButton As Button
    ''' <summary>
    ''' Nothing here means "not yet known", which is distinct from a real value of 0.
    ''' </summary>
    Public Property ClientID As Integer? = Nothing
    ''' <summary>
    ''' These Boolean? flags are tri-state. In a VB If test a Nothing value behaves like False, so
    ''' code that must tell "unknown" from "no" has to check HasValue rather than rely on If alone.
    ''' </summary>
    Public Property HasTaxDependentExpense As Boolean? = Nothing
    Public Property IsNotValidNationality As Boolean? = Nothing
    Public Property TaxReturnID As Integer? = Nothing
    Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
    Public Property DependentExpenseYNAnswerIDComboBox_Label As Label
    ''' <summary>
    ''' Given height 23, matching the two Add buttons rather than the 29 used by Save and Close.
    ''' </summary>
    Public Property DependentExpenseYNAnswerIDComboBox As ComboBox
    ''' <summary>
    ''' Both grid properties stay Nothing until the end of the constructor, because each grid is
    ''' created only after its columns exist.
    ''' </summary>
    Public Property TaxDependentExpenseGrid As Grid
    Public Property TaxDependentProviderGrid As Grid
    ''' <summary>
    ''' Runs in a fixed order: header labels, then buttons, then the combo box and its label, then
    ''' expense columns and the expense grid, then provider columns and the provider grid.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration
        ' The title gets size 14 in white and a fixed caption. The subtitle below gets size 12 in
        ' yellow and no caption, so its text must be set elsewhere.
        HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Child Care Expenses"}
        HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
        ' Close is named "CancelButton". Unlike Save, it gets no IsDataAction flag and no security
        ' group.
        MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        ' Set after construction because a VB object initializer can only assign direct members,
        ' not a nested member such as ControlPermissions.SecurityGroup. The same pattern repeats
        ' for each secured control below.
        MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"
        ' The Add buttons use height 23 against 29 for the main buttons. Their captions place the
        ' ampersand before different letters (A versus d), so the two captions mark distinct
        ' letters.
        Main_AddTaxDependentExpenseButton = New Button With {.Caption = "&Add Child Care Expense", .IsDataAction = True, .Height = 23, .Name = "AddTaxDependentExpense"}
        Main_AddTaxDependentExpenseButton.ControlPermissions.SecurityGroup = "TDO Submissions"
        Main_AddTaxDependentProviderButton = New Button With {.Caption = "A&dd Child Care Provider", .IsDataAction = True, .Height = 23, .Name = "AddTaxDependentProvider"}
        Main_AddTaxDependentProviderButton.ControlPermissions.SecurityGroup = "TDO Submissions"
        DependentExpenseYNAnswerIDComboBox = New ComboBox With {.Height = 23, .Name = "DependentExpenseYNAnswerIDComboBox"}
        DependentExpenseYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        ' The only control in this class given an explicit DesignPermissionType.
        DependentExpenseYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
        DependentExpenseYNAnswerIDComboBox_Label = New Label With {.Caption = "Child Care Expenses?:"}
        DependentExpenseYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        ' The first six columns of each grid are hidden Text bookkeeping columns with literal
        ' names rather than list field constants. Because these are Shared properties, creating a
        ' second Fields instance replaces the column objects that an earlier instance's grid was
        ' built from.
        TaxDependentExpenseGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        TaxDependentExpenseGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        TaxDependentExpenseGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        TaxDependentExpenseGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Differs from its five siblings by being pinned left and by carrying 21 in the fourth
        ' argument.
        TaxDependentExpenseGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        TaxDependentExpenseGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Key and parent ID columns take their names from TaxDependentExpense_List.Fields and stay
        ' hidden. The same TAXDEPENDENTEXPENSEID constant is passed to the Grid constructor below.
        TaxDependentExpenseGrid_Columns.TaxDependentExpenseID = New GridColumn(TaxDependentExpense_List.Fields.TAXDEPENDENTEXPENSEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        TaxDependentExpenseGrid_Columns.TaxReturnID = New GridColumn(TaxDependentExpense_List.Fields.TAXRETURNID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Every visible data column in both grids is ReadOnly, and the only Editable column is the
        ' ">>" button. In-grid changes therefore go through that button, even though the grid
        ' itself is Editable.
        TaxDependentExpenseGrid_Columns.TaxDependentExpenseFullName = New GridColumn(TaxDependentExpense_List.Fields.TAXDEPENDENTEXPENSEFULLNAME, ColumnType.Text, "Child Care Expense", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 204, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Separator columns get literal names with numeric suffixes, which keeps each name unique
        ' within the structure. Unlike the data columns, they carry no security group.
        TaxDependentExpenseGrid_Columns.PostSeparator123102 = New GridColumn("PostSeparator123102", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The caption is an empty string rather than Nothing. It is right-aligned and declared
        ' directly before ExpenseAmt, so the code sits against the amount.
        TaxDependentExpenseGrid_Columns.CurrencyCode = New GridColumn(TaxDependentExpense_List.Fields.CURRENCYCODE, ColumnType.Text, "", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 3, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' "#####,###,###,###,##0.00" is a .NET custom numeric format: digits are grouped by
        ' thousands, there are always two decimals, and at least one integer digit appears. For
        ' example, 1234.5 renders as "1,234.50" and 0.5 as "0.50". "n2" is the standard format
        ' with the same grouping and two decimals.
        TaxDependentExpenseGrid_Columns.ExpenseAmt = New GridColumn(TaxDependentExpense_List.Fields.EXPENSEAMT, ColumnType.Numeric, "Expense Amt", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
        TaxDependentExpenseGrid_Columns.PostSeparator116830 = New GridColumn("PostSeparator116830", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The vbCrLf splits the header across two lines, "Exchange" over "Rate". The USD column
        ' below uses the same technique.
        TaxDependentExpenseGrid_Columns.ExchangeRateText = New GridColumn(TaxDependentExpense_List.Fields.EXCHANGERATETEXT, ColumnType.Text, "Exchange" & vbCrLf & "Rate", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 79, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The only column in either grid with a summary: ColumnSummaryType.Sum, formatted like the
        ' cells. Rows of 100 and 250.5 would total "350.50".
        TaxDependentExpenseGrid_Columns.USDExpenseAmt = New GridColumn(TaxDependentExpense_List.Fields.USDEXPENSEAMT, ColumnType.Numeric, "USD" & vbCrLf & "Expense Amt", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.Sum, "#####,###,###,###,##0.00", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
        ' The button column's name is a literal built from the grid name plus the button name in
        ' upper case, not a list field. It is pinned right, shows ">>" and is the only column with
        ' True in the seventh argument.
        TaxDependentExpenseGrid_Columns.EditTaxDependentExpenseButton = New GridColumn("TAXDEPENDENTEXPENSEGRID_EDITTAXDEPENDENTEXPENSEBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Editable, True, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Receives only the column structure's Type, not the column objects. It can reach the
        ' columns solely through the Shared properties assigned above, which is why those
        ' assignments come before this call. The third argument names the hidden key column.
        TaxDependentExpenseGrid = New Grid("TaxDependentExpenseGrid",
                                           GetType(TaxDependentExpenseGrid_Columns),
                                           TaxDependentExpense_List.Fields.TAXDEPENDENTEXPENSEID,
                                           PermissionType.Editable,
                                           False,
                                           False,
                                           False,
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
        ' Same six hidden bookkeeping columns as the expense grid. They live in a different
        ' structure, so these Shared properties are separate storage despite the identical names.
        TaxDependentProviderGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        TaxDependentProviderGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        TaxDependentProviderGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        TaxDependentProviderGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        TaxDependentProviderGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        TaxDependentProviderGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Hidden key and parent ID columns come from TaxDependentProvider_List.Fields. The key
        ' name is repeated as the provider Grid's third argument.
        TaxDependentProviderGrid_Columns.TaxDependentProviderID = New GridColumn(TaxDependentProvider_List.Fields.TAXDEPENDENTPROVIDERID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        TaxDependentProviderGrid_Columns.TaxReturnID = New GridColumn(TaxDependentProvider_List.Fields.TAXRETURNID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The four visible provider columns are read-only Text, left-aligned, and secured by the
        ' same group as the expense columns.
        TaxDependentProviderGrid_Columns.ProviderName = New GridColumn(TaxDependentProvider_List.Fields.PROVIDERNAME, ColumnType.Text, "Child Care Provider", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 100, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        TaxDependentProviderGrid_Columns.ProviderTypeName = New GridColumn(TaxDependentProvider_List.Fields.PROVIDERTYPENAME, ColumnType.Text, "Provider Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        TaxDependentProviderGrid_Columns.ProviderShortAddress = New GridColumn(TaxDependentProvider_List.Fields.PROVIDERSHORTADDRESS, ColumnType.Text, "Address", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 129, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        TaxDependentProviderGrid_Columns.ProviderRef = New GridColumn(TaxDependentProvider_List.Fields.PROVIDERREF, ColumnType.Text, "EIN / SSN", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 100, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Mirrors the expense edit button: a literal upper-case name, ">>" caption, pinned right
        ' and Editable.
        TaxDependentProviderGrid_Columns.EditTaxDependentProviderButton = New GridColumn("TAXDEPENDENTPROVIDERGRID_EDITTAXDEPENDENTPROVIDERBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Editable, True, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Built with the same arguments as the expense grid except its name, column type and key
        ' field.
        TaxDependentProviderGrid = New Grid("TaxDependentProviderGrid",
                                           GetType(TaxDependentProviderGrid_Columns),
                                           TaxDependentProvider_List.Fields.TAXDEPENDENTPROVIDERID,
                                           PermissionType.Editable,
                                           False,
                                           False,
                                           False,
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
    ''' A Friend structure whose members are all Shared, so an instance carries no data. The type
    ''' serves as a column registry for its grid. To add a column, declare a Shared property here
    ''' and assign it in the constructor before the Grid is created.
    ''' </summary>
    Friend Structure TaxDependentExpenseGrid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property TaxDependentExpenseID As GridColumn
        Public Shared Property TaxReturnID As GridColumn
        Public Shared Property TaxDependentExpenseFullName As GridColumn
        Public Shared Property PostSeparator123102 As GridColumn
        Public Shared Property CurrencyCode As GridColumn
        Public Shared Property ExpenseAmt As GridColumn
        Public Shared Property PostSeparator116830 As GridColumn
        Public Shared Property ExchangeRateText As GridColumn
        Public Shared Property USDExpenseAmt As GridColumn
        Public Shared Property EditTaxDependentExpenseButton As GridColumn
    End Structure

    ''' <summary>
    ''' Holds 13 columns against 16 for the expense grid. It has no separators and no currency or
    ''' amount columns, so this grid has no summary row values.
    ''' </summary>
    Friend Structure TaxDependentProviderGrid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property TaxDependentProviderID As GridColumn
        Public Shared Property TaxReturnID As GridColumn
        Public Shared Property ProviderName As GridColumn
        Public Shared Property ProviderTypeName As GridColumn
        Public Shared Property ProviderShortAddress As GridColumn
        Public Shared Property ProviderRef As GridColumn
        Public Shared Property EditTaxDependentProviderButton As GridColumn
    End Structure
End Class
End Namespace
