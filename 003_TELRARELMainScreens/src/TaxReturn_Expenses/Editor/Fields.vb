' Creates and configures every control the itemized deduction expenses editor exposes: header
' labels, Save and Close buttons, two add buttons, two yes/no combo boxes with labels, and two
' expense grids. One grid is fed from TaxExpense_NonUSList field names and the other from
' TaxExpense_USList field names. Each grid's columns live in Shared properties of a nested
' structure. The constructor fills those properties before creating the Grid from that structure's
' type, so the column set is type-level state that every new Fields instance overwrites. Save, the
' add buttons, the combo boxes and labels, and both grids with their visible columns all carry the
' same "TDO Submissions" literal, so renaming that group means changing every occurrence.
Imports System.ComponentModel
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Interfaces
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Silos
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition


Namespace TaxReturn_Expenses.Editor

    ''' <summary>
    ''' Only the three header label properties carry an Implements IFields clause. The buttons,
    ''' combo boxes, grids and context values are plain public members that don't implement any
    ''' IFields member.
    ''' </summary>
    Public Class Fields : Implements IFields

        ''' <summary>
        ''' Set once from the constructor argument; ReadOnly means it can't be replaced after
        ''' construction.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Everything is built eagerly in one pass. The only control-typed property left unassigned
        ''' is HeaderPanelUserInfoLabel, which stays Nothing unless something outside sets it.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)

            _cfg = configuration

            ' Fixed caption in white. The two header fonts differ only in the first GetFont
            ' argument: 14 here and 12 for the subtitle.
            HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White, .Caption = "Itemized Deduction Expenses"}

            ' Unlike the title, no Caption is given here, so any subtitle text has to be assigned
            ' after construction.
            HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

            ' Close gets an explicit Name but neither IsDataAction nor a security group, unlike
            ' Save and the two add buttons. Both main buttons are 29 high with DefaultTabStop off.
            MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
            ' Save is flagged as a data action and tied to "TDO Submissions". It is the only
            ' button here constructed without a Name.
            MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' The letters after the ampersands across the four button captions are all different
            ' (C, S, D, A); a changed caption should keep them distinct.
            Main_AddTaxExpense_USExpenseButton = New Button With {.Caption = "A&dd US Expense", .Name = "AddTaxExpense_USExpense", .Height = 23, .IsDataAction = True}
            Main_AddTaxExpense_USExpenseButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Same settings as the US add button; only the caption and Name differ. Both are 23
            ' high, matching the combo boxes rather than the 29 of the main buttons.
            Main_AddTaxExpense_NonUSExpenseButton = New Button With {.Caption = "&Add Non-US Expense", .Name = "AddTaxExpense_NonUSExpense", .Height = 23, .IsDataAction = True}
            Main_AddTaxExpense_NonUSExpenseButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Each combo box gets the security group plus an explicit ReadWrite design permission.
            ' Its label gets only the security group, with no design permission.
            NonUSExpenseYNAnswerIDComboBox = New ComboBox With {.Name = "NonUSExpenseYNAnswerIDComboBox", .Height = 23}
            NonUSExpenseYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            NonUSExpenseYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
            NonUSExpenseYNAnswerIDComboBox_Label = New Label With {.Caption = "Non-US Itemized Deductions?:"}
            NonUSExpenseYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Mirrors the non-US pair above with US names and caption; keep the two blocks in step
            ' when changing either.
            USExpenseYNAnswerIDComboBox = New ComboBox With {.Name = "USExpenseYNAnswerIDComboBox", .Height = 23}
            USExpenseYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            USExpenseYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
            USExpenseYNAnswerIDComboBox_Label = New Label With {.Caption = "US Itemized Deductions?:"}
            USExpenseYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Six bookkeeping columns, named by literal strings rather than list fields, are all
            ' Hidden and carry no caption or security group.
            TaxExpense_NonUSGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            TaxExpense_NonUSGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            TaxExpense_NonUSGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            TaxExpense_NonUSGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Differs from its five hidden neighbours only in being pinned Left and passing 21 as
            ' the fourth argument; its permission is still Hidden.
            TaxExpense_NonUSGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            TaxExpense_NonUSGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Three hidden numeric columns built from TaxExpense_NonUSList field names, with no
            ' caption or security group. The TAXEXPENSEID field name used here is also passed to
            ' the Grid below.
            TaxExpense_NonUSGrid_Columns.TaxExpenseID = New GridColumn(TaxExpense_NonUSList.Fields.TAXEXPENSEID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            TaxExpense_NonUSGrid_Columns.TaxReturnID = New GridColumn(TaxExpense_NonUSList.Fields.TAXRETURNID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            TaxExpense_NonUSGrid_Columns.TrafficLightID = New GridColumn(TaxExpense_NonUSList.Fields.TRAFFICLIGHTID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The visible data columns are all ReadOnly and carry the security group; the only
            ' ReadWrite column in this grid is the edit button at the end.
            TaxExpense_NonUSGrid_Columns.CompositeExpenseText = New GridColumn(TaxExpense_NonUSList.Fields.COMPOSITEEXPENSETEXT, ColumnType.Text, "Expense Type", Nothing, PinnedColumnPosition.None, PermissionType.[ReadOnly], False, False, False, False, 73, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            TaxExpense_NonUSGrid_Columns.CurrencyCode = New GridColumn(TaxExpense_NonUSList.Fields.CURRENCYCODE, ColumnType.Text, "", Nothing, PinnedColumnPosition.None, PermissionType.[ReadOnly], False, False, False, False, 3, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Number column, right-aligned, with two display formats. The custom pattern renders
            ' 1234567.891 as 1,234,567.89 and 0 as 0.00; the "n2" standard format also gives two
            ' decimals with the culture's group separators.
            TaxExpense_NonUSGrid_Columns.ExpenseAmt = New GridColumn(TaxExpense_NonUSList.Fields.EXPENSEAMT, ColumnType.Number, "Expense Amt", 90, PinnedColumnPosition.None, PermissionType.[ReadOnly], False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            ' A Separator column with no list field behind it, passing 5 as the fourth argument
            ' and left unpinned, unlike the Pre separator that sits with the right-pinned columns.
            TaxExpense_NonUSGrid_Columns.PostSeparator116779 = New GridColumn("PostSeparator116779", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.[ReadOnly], False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' vbCrLf splits the header caption over two lines.
            TaxExpense_NonUSGrid_Columns.ExchangeRateText = New GridColumn(TaxExpense_NonUSList.Fields.EXCHANGERATETEXT, ColumnType.Text, "Exchange" & vbCrLf & "Rate", Nothing, PinnedColumnPosition.None, PermissionType.[ReadOnly], False, False, False, False, 79, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The only column in this grid with a Sum summary, formatted with the same pattern as
            ' its cells. Rows of 100 and 250.5 give a summary of 350.50.
            TaxExpense_NonUSGrid_Columns.USDExpenseAmt = New GridColumn(TaxExpense_NonUSList.Fields.USDEXPENSEAMT, ColumnType.Number, "USD" & vbCrLf & "Expense Amt", 90, PinnedColumnPosition.None, PermissionType.[ReadOnly], False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.Sum, "#####,###,###,###,##0.00", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            ' Pinned Right like the Status and edit button columns after it, so these three stay
            ' together at the grid's right edge.
            TaxExpense_NonUSGrid_Columns.PreSeparator122702 = New GridColumn("PreSeparator122702", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Right, PermissionType.[ReadOnly], False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            TaxExpense_NonUSGrid_Columns.QuestionStatusName = New GridColumn(TaxExpense_NonUSList.Fields.QUESTIONSTATUSNAME, ColumnType.Text, "Status", Nothing, PinnedColumnPosition.Right, PermissionType.[ReadOnly], False, False, False, False, 20, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The row button column, captioned ">>", is the only ReadWrite column and the only one
            ' passing True as the seventh argument. Its name is an uppercase literal unrelated to
            ' any list field.
            TaxExpense_NonUSGrid_Columns.EditTaxExpense_NonUSExpenseButton = New GridColumn("TAXEXPENSE_NONUSGRID_EDITTAXEXPENSE_NONUSEXPENSEBUTTON", ColumnType.ButtonColumn, ">>", 29, PinnedColumnPosition.Right, PermissionType.ReadWrite, True, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Only the structure's type is passed, not the column objects, along with the
            ' TAXEXPENSEID field name the hidden id column is built from. The Shared column
            ' assignments above therefore run first. Grid-level permission is ReadWrite under the
            ' same security group.
            TaxExpense_NonUSGrid = New Grid("TaxExpense_NonUSGrid", GetType(Fields.TaxExpense_NonUSGrid_Columns),
             TaxExpense_NonUSList.Fields.TAXEXPENSEID, PermissionType.ReadWrite, False, False, True, False, False, False, "TDO Submissions", False, Nothing, Nothing, Nothing, False, True)

            ' The US grid repeats the non-US definition column for column. It uses
            ' TaxExpense_USList field names and its own separator and button names, so keep the
            ' two blocks aligned if both grids should look alike.
            TaxExpense_USGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            TaxExpense_USGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            TaxExpense_USGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            TaxExpense_USGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' As in the non-US grid, this is the only bookkeeping column pinned Left with 21 as
            ' the fourth argument.
            TaxExpense_USGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            TaxExpense_USGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Hidden numeric columns from TaxExpense_USList. The TAXEXPENSEID field name is reused
            ' as the Grid argument below.
            TaxExpense_USGrid_Columns.TaxExpenseID = New GridColumn(TaxExpense_USList.Fields.TAXEXPENSEID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            TaxExpense_USGrid_Columns.TaxReturnID = New GridColumn(TaxExpense_USList.Fields.TAXRETURNID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            TaxExpense_USGrid_Columns.TrafficLightID = New GridColumn(TaxExpense_USList.Fields.TRAFFICLIGHTID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            TaxExpense_USGrid_Columns.CompositeExpenseText = New GridColumn(TaxExpense_USList.Fields.COMPOSITEEXPENSETEXT, ColumnType.Text, "Expense Type", Nothing, PinnedColumnPosition.None, PermissionType.[ReadOnly], False, False, False, False, 73, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            TaxExpense_USGrid_Columns.CurrencyCode = New GridColumn(TaxExpense_USList.Fields.CURRENCYCODE, ColumnType.Text, "", Nothing, PinnedColumnPosition.None, PermissionType.[ReadOnly], False, False, False, False, 3, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            TaxExpense_USGrid_Columns.ExpenseAmt = New GridColumn(TaxExpense_USList.Fields.EXPENSEAMT, ColumnType.Number, "Expense Amt", 90, PinnedColumnPosition.None, PermissionType.[ReadOnly], False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            TaxExpense_USGrid_Columns.PostSeparator116787 = New GridColumn("PostSeparator116787", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.[ReadOnly], False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            TaxExpense_USGrid_Columns.ExchangeRateText = New GridColumn(TaxExpense_USList.Fields.EXCHANGERATETEXT, ColumnType.Text, "Exchange" & vbCrLf & "Rate", Nothing, PinnedColumnPosition.None, PermissionType.[ReadOnly], False, False, False, False, 79, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Same Sum summary and pattern as the non-US total. Values of 1000 and 0.456 sum to
            ' 1000.456 and show as 1,000.46.
            TaxExpense_USGrid_Columns.USDExpenseAmt = New GridColumn(TaxExpense_USList.Fields.USDEXPENSEAMT, ColumnType.Number, "USD" & vbCrLf & "Expense Amt", 90, PinnedColumnPosition.None, PermissionType.[ReadOnly], False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.Sum, "#####,###,###,###,##0.00", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            ' Pinned Right together with Status and the edit button column.
            TaxExpense_USGrid_Columns.PreSeparator122700 = New GridColumn("PreSeparator122700", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Right, PermissionType.[ReadOnly], False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            TaxExpense_USGrid_Columns.QuestionStatusName = New GridColumn(TaxExpense_USList.Fields.QUESTIONSTATUSNAME, ColumnType.Text, "Status", Nothing, PinnedColumnPosition.Right, PermissionType.[ReadOnly], False, False, False, False, 20, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The name literal differs from the non-US button column's, so code matching on the
            ' name can tell the two grids' buttons apart.
            TaxExpense_USGrid_Columns.EditTaxExpense_USExpenseButton = New GridColumn("TAXEXPENSE_USGRID_EDITTAXEXPENSE_USEXPENSEBUTTON", ColumnType.ButtonColumn, ">>", 29, PinnedColumnPosition.Right, PermissionType.ReadWrite, True, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Like the non-US grid, this is built after its Shared columns are set and receives
            ' only the structure type and the TaxExpense_USList TAXEXPENSEID field name.
            TaxExpense_USGrid = New Grid("TaxExpense_USGrid", GetType(Fields.TaxExpense_USGrid_Columns),
            TaxExpense_USList.Fields.TAXEXPENSEID, PermissionType.ReadWrite, False, False, True, False, False, False, "TDO Submissions", False, Nothing, Nothing, Nothing, False, True)

        End Sub

        ''' <summary>
        ''' Assigned in the constructor with a fixed caption, and exposed through IFields.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' Not created in the constructor, so it is Nothing unless assigned from outside.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
        ''' <summary>
        ''' Starts with a fixed screen number rather than Nothing; every other nullable property
        ''' here starts as Nothing.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4863
        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button
        Public Property Main_AddTaxExpense_USExpenseButton As Button
        Public Property Main_AddTaxExpense_NonUSExpenseButton As Button

        ''' <summary>
        ''' Integer? lets Nothing mean unset, distinct from any real id including 0.
        ''' </summary>
        Public Property ClientID As Integer? = Nothing

        ''' <summary>
        ''' These Boolean? flags are Nothing until set. An If test treats Nothing the same as False,
        ''' so check HasValue where unset must differ from False.
        ''' </summary>
        Public Property HasTaxExpense_NonUS As Boolean? = Nothing
        Public Property HasTaxExpense_US As Boolean? = Nothing
        Public Property IsNotValidNationality As Boolean? = Nothing

        Public Property TaxReturnID As Integer? = Nothing

        ''' <summary>
        ''' Also tri-state; Nothing here is distinct from a known False.
        ''' </summary>
        Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing

        ''' <summary>
        ''' Built in the constructor with their permissions. The combo boxes get no items or data
        ''' source here.
        ''' </summary>
        Public Property NonUSExpenseYNAnswerIDComboBox_Label As Label
        Public Property NonUSExpenseYNAnswerIDComboBox As ComboBox
        Public Property USExpenseYNAnswerIDComboBox_Label As Label
        Public Property USExpenseYNAnswerIDComboBox As ComboBox

        ''' <summary>
        ''' Holds no instance data: its Shared properties act as a type-level column registry. Every
        ''' Fields instance writes the same slots, so the values from the last constructor to run
        ''' are the ones that remain.
        ''' </summary>
        Friend Structure TaxExpense_NonUSGrid_Columns

            ''' <summary>
            ''' Hidden bookkeeping columns come first, then list-field columns, then the button
            ''' column; the constructor assigns them in this same order.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn ' Column used to track row changes
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            Public Shared Property TaxExpenseID As GridColumn
            Public Shared Property TaxReturnID As GridColumn
            Public Shared Property TrafficLightID As GridColumn
            Public Shared Property CompositeExpenseText As GridColumn
            Public Shared Property CurrencyCode As GridColumn
            Public Shared Property ExpenseAmt As GridColumn
            Public Shared Property PostSeparator116779 As GridColumn
            Public Shared Property ExchangeRateText As GridColumn
            Public Shared Property USDExpenseAmt As GridColumn
            Public Shared Property PreSeparator122702 As GridColumn
            Public Shared Property QuestionStatusName As GridColumn

            ''' <summary>
            ''' Set to a ButtonColumn, the only ReadWrite column of this grid.
            ''' </summary>
            Public Shared Property EditTaxExpense_NonUSExpenseButton As GridColumn

        End Structure

        ''' <summary>
        ''' Created in the constructor after all TaxExpense_NonUSGrid_Columns properties are set.
        ''' </summary>
        Public Property TaxExpense_NonUSGrid As Grid

        ''' <summary>
        ''' Same registry shape as the non-US structure, with its own separator and button property
        ''' names. Its Shared values are likewise overwritten by each new Fields.
        ''' </summary>
        Friend Structure TaxExpense_USGrid_Columns

            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn ' Column used to track row changes
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            Public Shared Property TaxExpenseID As GridColumn
            Public Shared Property TaxReturnID As GridColumn
            Public Shared Property TrafficLightID As GridColumn
            Public Shared Property CompositeExpenseText As GridColumn
            Public Shared Property CurrencyCode As GridColumn
            Public Shared Property ExpenseAmt As GridColumn
            Public Shared Property PostSeparator116787 As GridColumn
            Public Shared Property ExchangeRateText As GridColumn
            Public Shared Property USDExpenseAmt As GridColumn
            Public Shared Property PreSeparator122700 As GridColumn
            Public Shared Property QuestionStatusName As GridColumn

            ''' <summary>
            ''' Set to a ButtonColumn whose name literal ends in EDITTAXEXPENSE_USEXPENSEBUTTON.
            ''' </summary>
            Public Shared Property EditTaxExpense_USExpenseButton As GridColumn

        End Structure

        ''' <summary>
        ''' Created last in the constructor, after all US column properties are assigned.
        ''' </summary>
        Public Property TaxExpense_USGrid As Grid

    End Class

End Namespace
