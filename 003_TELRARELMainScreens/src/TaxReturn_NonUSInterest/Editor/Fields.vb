' Builds the controls and grid columns for the Non-US bank interest editor and exposes them as
' properties through the IFields interface. The constructor creates the header labels, the Close,
' Save and Add buttons and the answer combo box, then fills every column property of Grid_Columns
' before it creates the Grid from that structure's type. Most controls and data columns are tied
' to the "TDO Submissions" security group. The columns live in Shared properties, so they belong
' to the class rather than to one instance, and each new Fields replaces the columns set by the
' one before.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security

Namespace TaxReturn_NonUSInterest.Editor
	''' <summary>
	''' Holds no behaviour of its own. The screen reads these ready-built controls through the
	''' IFields properties and the public properties below.
	''' </summary>
	Public Class Fields
		Implements RalnoRo.WinForms.Interfaces.IFields

		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' The order matters: the controls and columns are all assigned before the Grid is created,
		''' so the Shared column properties are filled by the time the Grid receives
		''' GetType(Grid_Columns).
		''' </summary>
		Sub New(configuration As Configuration)
			_cfg = configuration
			'Header Panel Fields
			HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Non-US Bank Interest"}
			' The subtitle is created with only a font and colour and no caption, so it shows no
			' text until a caption is assigned.
			HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

			'Main Panel Fields
			Dim cancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Close"}
			' Close has no SecurityGroup and no IsDataAction flag, unlike Save and Add Bank
			' Interest, which set both.
			cancelButton.Height = 29
			cancelButton.DefaultTabStop = False
			MainCancelButton = cancelButton

			' The ampersand in "&Save" marks S as the access-key letter, in the WinForms mnemonic
			' style the other captions also use.
			Dim saveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save"}
			saveButton.Height = 29
			saveButton.DefaultTabStop = False
			MainSaveButton = saveButton
			' The group is set through the property after assignment. MainSaveButton and
			' saveButton refer to the same object, so this is the same as setting it on the local.
			MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

			Dim AddTaxInterest_NonUSButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "&Add Bank Interest", .Name = "AddTaxInterest_NonUS"}
			AddTaxInterest_NonUSButton.Height = 23
			' Setting IsDataAction after construction has the same effect as setting it in the
			' With initializer, as Save does.
			AddTaxInterest_NonUSButton.IsDataAction = True
			Main_AddTaxInterest_NonUSButton = AddTaxInterest_NonUSButton
			Main_AddTaxInterest_NonUSButton.ControlPermissions.SecurityGroup = "TDO Submissions"

			'Main Panel Searches Fields
			Dim NonUSInterestYNAnswerIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "NonUSInterestYNAnswerIDComboBox"}
			NonUSInterestYNAnswerIDComboBox.Height = 23
			Me.NonUSInterestYNAnswerIDComboBox = NonUSInterestYNAnswerIDComboBox
			Me.NonUSInterestYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
			' EditAllways is given only to this combo box, the grid's >> button column and the
			' Grid itself. Every data column is ReadOnly.
			Me.NonUSInterestYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.EditAllways

			' The label gets the same security group as the combo box it captions.
			NonUSInterestYNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Non-US Bank Interest?:"}
			NonUSInterestYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

			'Main Panel Grid Columns
			Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The error button column is the only one pinned Left. It is also the only bookkeeping
			' column with a fourth argument (21).
			Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' From here on, data columns take their names from the TaxInterest_NonUSList.Fields
			' constants, so they follow the field names of that data list. The three ID columns
			' are Numeric but Hidden.
			Grid_Columns.TaxInterestID = New GridColumn(TELRAREL.Common.DAL.Silos.TaxInterest_NonUSList.Fields.TAXINTERESTID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.TaxReturnID = New GridColumn(TELRAREL.Common.DAL.Silos.TaxInterest_NonUSList.Fields.TAXRETURNID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.TrafficLightID = New GridColumn(TELRAREL.Common.DAL.Silos.TaxInterest_NonUSList.Fields.TRAFFICLIGHTID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The visible text columns all pass "TDO Submissions" and a number in the eleventh
			' position (100 here, 29, 50, 25, 3, 79, 20 below). The amount columns leave that
			' position Nothing and pass 90 as the fourth argument instead.
			Grid_Columns.BankName = New GridColumn(TELRAREL.Common.DAL.Silos.TaxInterest_NonUSList.Fields.BANKNAME, ColumnType.Text, "Bank Name", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 100, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.BankAccountNo = New GridColumn(TELRAREL.Common.DAL.Silos.TaxInterest_NonUSList.Fields.BANKACCOUNTNO, ColumnType.Text, "Bank Account No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 29, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.CountryName = New GridColumn(TELRAREL.Common.DAL.Silos.TaxInterest_NonUSList.Fields.COUNTRYNAME, ColumnType.Text, "Country", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.TSJTypeName = New GridColumn(TELRAREL.Common.DAL.Silos.TaxInterest_NonUSList.Fields.TSJTYPENAME, ColumnType.Text, "Account Holder", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The separators are named columns of type Separator. This one and PostSeparator116425
			' enclose the amounts in the account's own currency (CurrencyCode, InterestAmt,
			' TaxAmt).
			Grid_Columns.PreSeparator116431 = New GridColumn("PreSeparator116431", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The currency code has an empty caption and is right-aligned, so it reads next to the
			' right-aligned InterestAmt column that follows it.
			Grid_Columns.CurrencyCode = New GridColumn(TELRAREL.Common.DAL.Silos.TaxInterest_NonUSList.Fields.CURRENCYCODE, ColumnType.Text, "", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 3, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Both format strings give two decimals with thousands grouping. For example, 1234.5
			' shows as 1,234.50 under "#,##0.00"-style custom formatting and also under "n2". The
			' leading # groups only allow more digits.
			Grid_Columns.InterestAmt = New GridColumn(TELRAREL.Common.DAL.Silos.TaxInterest_NonUSList.Fields.INTERESTAMT, ColumnType.Numeric, "Interest Amt", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
			' Neither native-currency amount has a summary. Rows may carry different CurrencyCode
			' values, and only the USD columns below are totalled.
			Grid_Columns.TaxAmt = New GridColumn(TELRAREL.Common.DAL.Silos.TaxInterest_NonUSList.Fields.TAXAMT, ColumnType.Numeric, "Tax Withheld", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
			Grid_Columns.PostSeparator116425 = New GridColumn("PostSeparator116425", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' vbCrLf splits the header caption over two lines. The USD columns below do the same.
			Grid_Columns.ExchangeRateText = New GridColumn(TELRAREL.Common.DAL.Silos.TaxInterest_NonUSList.Fields.EXCHANGERATETEXT, ColumnType.Text, "Exchange" & vbCrLf & "Rate", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 79, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' ColumnSummaryType.Sum gives this column a total, formatted with the same two-decimal
			' pattern as its cells. If the rows are 100.25 and 50.10, the total shows 150.35.
			Grid_Columns.USDInterestAmt = New GridColumn(TELRAREL.Common.DAL.Silos.TaxInterest_NonUSList.Fields.USDINTERESTAMT, ColumnType.Numeric, "USD" & vbCrLf & "Interest Amt", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.Sum, "#####,###,###,###,##0.00", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
			' This column is totalled in the same way as USD interest, so the grid gives both USD
			' sums side by side.
			Grid_Columns.USDTaxAmt = New GridColumn(TELRAREL.Common.DAL.Silos.TaxInterest_NonUSList.Fields.USDTAXAMT, ColumnType.Numeric, "USD" & vbCrLf & "Tax Withheld", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.Sum, "#####,###,###,###,##0.00", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
			' This separator, the Status column and the >> button are the only columns pinned
			' Right. They stay together at the right edge while the columns between scroll.
			Grid_Columns.PreSeparator122469 = New GridColumn("PreSeparator122469", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.QuestionStatusName = New GridColumn(TELRAREL.Common.DAL.Silos.TaxInterest_NonUSList.Fields.QUESTIONSTATUSNAME, ColumnType.Text, "Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.ReadOnly, False, False, False, False, 20, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The edit button column uses its own literal name and ">>" as its caption. It is the
			' only column passing True in the seventh position. After this line the Grid is built
			' with TAXINTERESTID, the same field the hidden TaxInterestID column uses.
			Grid_Columns.EditTaxInterest_NonUSButton = New GridColumn("GRID_EDITTAXINTEREST_NONUSBUTTON", ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.EditAllways, True, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			'Main Panel Grid Fields
			Grid = New RalnoRo.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), TELRAREL.Common.DAL.Silos.TaxInterest_NonUSList.Fields.TAXINTERESTID, PermissionType.EditAllways, False, False, True, False, False, False, "TDO Submissions", False, Nothing, Nothing, Nothing, False, True)
		End Sub

		'Header Panel Items
		Public Property HeaderPanelTitleLabel As Controls.Labels.Label Implements Interfaces.IFields.HeaderPanelTitleLabel
		Public Property HeaderPanelSubTitleLabel As Controls.Labels.Label Implements Interfaces.IFields.HeaderPanelSubTitleLabel
		Public Property HeaderPanelUserInfoLabel As Controls.Labels.Label Implements Interfaces.IFields.HeaderPanelUserInfoLabel
		''' <summary>
		''' Unlike the Nullable properties below, this one starts with a fixed value rather than
		''' Nothing.
		''' </summary>
		Public Property AppScreenID As Integer? = 4857

		'Main Panel Items
		Public Property MainSaveButton As Controls.Buttons.Button
		Public Property MainCancelButton As Controls.Buttons.Button
		''' <summary>
		''' Add Bank Interest is exposed only through this class's own property, not through an
		''' IFields member. The same holds for Save and Close above.
		''' </summary>
		Public Property Main_AddTaxInterest_NonUSButton As Controls.Buttons.Button

		''' <summary>
		''' The class never assigns these five context values. Each stays Nothing until code outside
		''' this class sets it, so code reading them must handle Nothing.
		''' </summary>
		Public Property ClientID As Integer? = Nothing
		Public Property HasTaxInterest_NonUS As Boolean? = Nothing
		Public Property IsNotValidNationality As Boolean? = Nothing
		Public Property TaxReturnID As Integer? = Nothing
		''' <summary>
		''' Being Boolean?, this property has three states: True, False and Nothing when unset. An
		''' If test on it alone treats Nothing differently from False.
		''' </summary>
		Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing

		'Main Panel Searches Fields
		Public Property NonUSInterestYNAnswerIDComboBox_Label As Controls.Labels.Label
		''' <summary>
		''' The combo box is created with no items. This class fills only its name, height and
		''' permissions.
		''' </summary>
		Public Property NonUSInterestYNAnswerIDComboBox As Controls.ComboBoxes.ComboBox

		'Main Panel Grid Fields
		Public Property Grid As Controls.Grids.Grid

		''' <summary>
		''' The Grid receives only this structure's type, so it can only see columns through these
		''' Shared properties. Every column property, and the structure itself, carries GridStartup.
		''' </summary>
		<GridStartup()>
		Friend Structure Grid_Columns
			''' <summary>
			''' Shared means one column object per property for the whole process. Building a second
			''' Fields reassigns all of these, and any Grid still reading them sees the newer
			''' columns.
			''' </summary>
			<GridStartup()> Public Shared Property COLUMN_ISVALID As GridColumn
			<GridStartup()> Public Shared Property COLUMN_HASCHANGED As GridColumn
			<GridStartup()> Public Shared Property COLUMN_ISDELETED As GridColumn
			<GridStartup()> Public Shared Property COLUMN_ERRORFLAG As GridColumn
			<GridStartup()> Public Shared Property COLUMN_ERRORBUTTON As GridColumn
			<GridStartup()> Public Shared Property COLUMN_ERRORTEXT As GridColumn
			<GridStartup()> Public Shared Property TaxInterestID As GridColumn
			<GridStartup()> Public Shared Property TaxReturnID As GridColumn
			<GridStartup()> Public Shared Property TrafficLightID As GridColumn
			<GridStartup()> Public Shared Property BankName As GridColumn
			<GridStartup()> Public Shared Property BankAccountNo As GridColumn
			<GridStartup()> Public Shared Property CountryName As GridColumn
			<GridStartup()> Public Shared Property TSJTypeName As GridColumn
			<GridStartup()> Public Shared Property PreSeparator116431 As GridColumn
			<GridStartup()> Public Shared Property CurrencyCode As GridColumn
			<GridStartup()> Public Shared Property InterestAmt As GridColumn
			<GridStartup()> Public Shared Property TaxAmt As GridColumn
			<GridStartup()> Public Shared Property PostSeparator116425 As GridColumn
			<GridStartup()> Public Shared Property ExchangeRateText As GridColumn
			<GridStartup()> Public Shared Property USDInterestAmt As GridColumn
			<GridStartup()> Public Shared Property USDTaxAmt As GridColumn
			<GridStartup()> Public Shared Property PreSeparator122469 As GridColumn
			<GridStartup()> Public Shared Property QuestionStatusName As GridColumn
			''' <summary>
			''' The declaration order here matches the order in which the constructor assigns the
			''' columns.
			''' </summary>
			<GridStartup()> Public Shared Property EditTaxInterest_NonUSButton As GridColumn
		End Structure

	End Class
End Namespace
