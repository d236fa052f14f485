' Builds the controls for an editor screen that lists foreign housing expenses on a tax return:
' header labels, Save, Close and Add buttons, a yes/no combo box with its label, and a grid of
' expense rows. The constructor creates each control and places most of them in the "TDO
' Submissions" security group. It then fills the shared column properties of the nested structure.
' The grid is built last, after every column property is set, and is given the structure's type
' rather than the individual columns.
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.DAL.Silos

Namespace TaxReturn_FEIEExpense.Editor
Public Class Fields
    Implements IFields

    Private ReadOnly _cfg As Configuration
    
    Public Property HeaderPanelTitleLabel As Labels.Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Labels.Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Labels.Label Implements IFields.HeaderPanelUserInfoLabel
    Public Property AppScreenID As Integer? = 4965
    
    Public Property MainSaveButton As Buttons.Button
    Public Property MainCancelButton As Buttons.Button
    Public Property Main_AddTaxExpense_FEIEExpenseButton As Buttons.Button
    
    ''' <summary>
    ''' These nullable state values start as Nothing, which marks them as not yet known; the
    ''' constructor never sets them.
    ''' </summary>
    Public Property ClientID As Integer? = Nothing
    Public Property HasTaxExpense_FEIE As Boolean? = Nothing
    Public Property IsNotValidNationality As Boolean? = Nothing
    Public Property TaxReturnID As Integer? = Nothing
    Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing

    Public Property FEIEExpenseYNAnswerIDComboBox_Label As Labels.Label
    Public Property FEIEExpenseYNAnswerIDComboBox As ComboBoxes.ComboBox

    Public Property TaxExpense_FEIEGrid As Grid
    ''' <summary>
    ''' Every member is Shared, so the columns are common to all Fields instances, and each new
    ''' Fields reassigns them.
    ''' </summary>
    Friend Structure TaxExpense_FEIEGrid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        Public Shared Property TaxExpenseID As GridColumn
        Public Shared Property TaxReturnID As GridColumn
        Public Shared Property CompositeExpenseText As GridColumn
        Public Shared Property CurrencyCode As GridColumn
        Public Shared Property ExpenseAmt As GridColumn
        Public Shared Property PostSeparator117404 As GridColumn
        Public Shared Property ExchangeRateText As GridColumn
        Public Shared Property USDExpenseAmt As GridColumn
        Public Shared Property EditTaxExpense_FEIEExpenseButton As GridColumn
    End Structure

    ''' <summary>
    ''' Only the two header labels, three buttons, combo box, combo label and grid are created here;
    ''' the user-info label is left unset.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        _cfg = configuration

        _HeaderPanelTitleLabel = New Labels.Label With {.Font=StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Foreign Housing Expenses"}
        _HeaderPanelSubTitleLabel = New Labels.Label With {.Font=StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
        ' The Close button is not flagged as a data action and has no security group, unlike Save
        ' and Add. It is also kept out of the default tab order.
        Dim cancelButton As New Buttons.Button With {.Name = "CancelButton", .Caption = "&Close"}
        cancelButton.Height = 29
        cancelButton.DefaultTabStop = False
        _MainCancelButton = cancelButton
        ' Save is a data action and is restricted to the same security group as the rest of the
        ' editable controls.
        Dim saveButton As New Buttons.Button With {.IsDataAction = True, .Caption = "&Save"}
        saveButton.Height = 29
        saveButton.DefaultTabStop = False
        _MainSaveButton = saveButton
        _MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"
        ' Add is 23 high, against 29 for the footer buttons, and is also a data action in the same
        ' group.
        Dim addTaxExpense_FEIEExpenseButton As New Buttons.Button With {.Caption = "&Add Foreign Housing Expense", .Name = "AddTaxExpense_FEIEExpense"}
        addTaxExpense_FEIEExpenseButton.Height = 23
        addTaxExpense_FEIEExpenseButton.IsDataAction = True '2013-09-19 access expenses being set to isdataaction
        _Main_AddTaxExpense_FEIEExpenseButton = addTaxExpense_FEIEExpenseButton
        _Main_AddTaxExpense_FEIEExpenseButton.ControlPermissions.SecurityGroup = "TDO Submissions"

        Dim FEIEExpenseYNAnswerIDComboBox As New ComboBoxes.ComboBox With {.Name = "FEIEExpenseYNAnswerIDComboBox"} '2019-10-23
        FEIEExpenseYNAnswerIDComboBox.Height = 23
        _FEIEExpenseYNAnswerIDComboBox = FEIEExpenseYNAnswerIDComboBox
        _FEIEExpenseYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        ' The combo box is the only control given a Full design permission here. Its label shares
        ' the combo box's security group.
        _FEIEExpenseYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Full
        _FEIEExpenseYNAnswerIDComboBox_Label = New Labels.Label With {.Caption = "Foreign Housing Expenses?:"}
        _FEIEExpenseYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        
        ' The bookkeeping columns are named text columns with no caption. Only the error button
        ' sets a width, 21, and it is pinned to the left.
        TaxExpense_FEIEGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text) '2015-11-03
        TaxExpense_FEIEGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text) '2019-12-20
        TaxExpense_FEIEGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text) '2019-01-22
        TaxExpense_FEIEGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text) '2019-01-24
        TaxExpense_FEIEGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, , 21, Telerik.WinControls.UI.PinnedColumnPosition.Left) '2019-01-21
        TaxExpense_FEIEGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text) '2019-01-21

        ' The key columns take their names from the TaxExpense_FEIEList field constants and get an
        ' Integer type but no caption.
        TaxExpense_FEIEGrid_Columns.TaxExpenseID = New GridColumn(TaxExpense_FEIEList.Fields.TaxExpenseID, ColumnType.Integer) '2019-08-28
        TaxExpense_FEIEGrid_Columns.TaxReturnID = New GridColumn(TaxExpense_FEIEList.Fields.TaxReturnID, ColumnType.Integer) '2019-08-28
        ' The descriptive data columns are ReadOnly, so rows are not edited in the grid cells.
        TaxExpense_FEIEGrid_Columns.CompositeExpenseText = New GridColumn(TaxExpense_FEIEList.Fields.CompositeExpenseText, ColumnType.Text, "Expense Type", , , PermissionType.ReadOnly, , , , , 73, , , "TDO Submissions") '2019-08-28
        TaxExpense_FEIEGrid_Columns.CurrencyCode = New GridColumn(TaxExpense_FEIEList.Fields.CurrencyCode, ColumnType.Text, "", , , PermissionType.ReadOnly, , , , , 3, , , "TDO Submissions") '2016-01-08
        ' The amount is a right-aligned Decimal column 90 wide, formatted with the "n2" format:
        ' two decimals with group separators.
        TaxExpense_FEIEGrid_Columns.ExpenseAmt = New GridColumn(TaxExpense_FEIEList.Fields.ExpenseAmt, ColumnType.Decimal, "Expense Amt", 90, , PermissionType.ReadOnly, , , , , , , , "TDO Submissions", , , , , ContentAlignment.MiddleRight, , , , "#####,###,###,###,##0.00", "n2") '2019-08-28
        ' A separator column 5 wide sits between the original amount and the exchange rate.
        TaxExpense_FEIEGrid_Columns.PostSeparator117404 = New GridColumn("PostSeparator117404", ColumnType.Separator, , 5, , PermissionType.ReadOnly)
        TaxExpense_FEIEGrid_Columns.ExchangeRateText = New GridColumn(TaxExpense_FEIEList.Fields.ExchangeRateText, ColumnType.Text, "Exchange" & vbCrLf & "Rate", , , PermissionType.ReadOnly, , , , , 79, , , "TDO Submissions") '2019-08-28
        ' The USD amount is the only column with a Sum summary, and the total uses the same number
        ' mask as the cells.
        TaxExpense_FEIEGrid_Columns.USDExpenseAmt = New GridColumn(TaxExpense_FEIEList.Fields.USDExpenseAmt, ColumnType.Decimal, "USD" & vbCrLf & "Expense Amt", 90, , PermissionType.ReadOnly, , , , , , , , "TDO Submissions", ColumnSummaryType.Sum, "#####,###,###,###,##0.00", , , ContentAlignment.MiddleRight, , , , "#####,###,###,###,##0.00", "n2") '2019-08-28
        ' The ">>" button column is pinned to the right, 29 wide, and has Full permission, unlike
        ' the ReadOnly data columns.
        TaxExpense_FEIEGrid_Columns.EditTaxExpense_FEIEExpenseButton = New GridColumn("TAXEXPENSE_FEIEGRID_EDITTAXEXPENSE_FEIEEXPENSEBUTTON", ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Full, True, , , , , , , "TDO Submissions") '2019-08-28
        ' The grid uses the TaxExpenseID field as its key and gets Full permission in the same
        ' security group.
        _TaxExpense_FEIEGrid = New Grid("TaxExpense_FEIEGrid", GetType(TaxExpense_FEIEGrid_Columns), TaxExpense_FEIEList.Fields.TaxExpenseID, PermissionType.Full, False, False, False, False, False, False, "TDO Submissions", False, Nothing, Nothing, Nothing, False, True) '2016-01-19
    End Sub
End Class
End Namespace
