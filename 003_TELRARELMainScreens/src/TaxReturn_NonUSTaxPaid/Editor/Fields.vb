' Creates and configures every control for a screen that edits non-US tax payments and refunds:
' header labels, Close and Save buttons, an add button, three yes/no combo boxes with their
' labels, and a grid of payments. The constructor does all of the building. Most of these controls
' are tied to the "TDO Submissions" security group. The grid's columns are shared properties of
' the nested Grid_Columns structure, and they are filled in before the grid is built from that
' structure's type. The nullable properties start as Nothing and are never assigned in this class,
' so other code must set them.
Imports System.Drawing

Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security

Imports TELRAREL.Common.DAL.Silos

Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace TaxReturn_NonUSTaxPaid.Editor
	Public Class Fields
		Implements IFields

		''' <summary>
		''' Configuration passed to the constructor, kept read-only for the life of this instance.
		''' </summary>
		Private ReadOnly _cfg As Configuration


		''' <summary>
		''' Builds the controls in a fixed order: header, buttons, combo boxes, grid columns and
		''' then the grid. The column step must stay ahead of the grid step, because the grid is
		''' given only the Grid_Columns type.
		''' </summary>
		Public Sub New(ByVal configuration As Configuration)
			_cfg = configuration

			' The subtitle is given a font and colour but no caption, so it stays blank until
			' other code sets its text.
			HeaderPanelTitleLabel = New Labels.Label() With {.Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White, .Caption = "Non-US Tax Payments or Refunds"}
			HeaderPanelSubTitleLabel = New Labels.Label() With {.Font = StyleHelper.GetFont(12.0F, False, False), .ForeColor = Color.Yellow}

			' Close is not a data action and gets no security group, unlike Save and Add. The "&"
			' makes Alt+C its access key.
			MainCancelButton = New Buttons.Button() With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
			MainSaveButton = New Buttons.Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
			' Save is a data action and is limited to the "TDO Submissions" group, the same group
			' used by the grid and the other editable controls.
			MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

			' Height 23 matches the combo boxes, while the Save and Close buttons use 29.
			Main_AddTaxPayment_NonUSButton = New Buttons.Button() With {.Caption = "&Add Non-US Tax Payment or Refund", .Name = "AddTaxPayment_NonUS", .Height = 23, .IsDataAction = True}
			Main_AddTaxPayment_NonUSButton.ControlPermissions.SecurityGroup = "TDO Submissions"

			' Each of the three yes/no combo boxes follows the same pattern. Its Name matches its
			' property name, its design permission is Edit, and its caption label gets the same
			' security group.
			NonUSTaxReturnFileYNAnswerIDComboBox = New ComboBoxes.ComboBox() With {.Name = "NonUSTaxReturnFileYNAnswerIDComboBox", .Height = 23}
			NonUSTaxReturnFileYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
			NonUSTaxReturnFileYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
			NonUSTaxReturnFileYNAnswerIDComboBox_Label = New Labels.Label() With {.Caption = "Non-US Tax Return Uploaded?:"}
			NonUSTaxReturnFileYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

			NonUSTaxReturnYNAnswerIDComboBox = New ComboBoxes.ComboBox() With {.Name = "NonUSTaxReturnYNAnswerIDComboBox", .Height = 23}
			NonUSTaxReturnYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
			NonUSTaxReturnYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
			NonUSTaxReturnYNAnswerIDComboBox_Label = New Labels.Label() With {.Caption = "Submitted non-US Tax Return?:"}
			NonUSTaxReturnYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

			NonUSTaxYNAnswerIDComboBox = New ComboBoxes.ComboBox() With {.Name = "NonUSTaxYNAnswerIDComboBox", .Height = 23}
			NonUSTaxYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
			NonUSTaxYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
			NonUSTaxYNAnswerIDComboBox_Label = New Labels.Label() With {.Caption = "Non-US Tax Payments?:"}
			NonUSTaxYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

			' The first six columns are hidden text columns with no caption. Only
			' COLUMN_ERRORBUTTON sets a width (21) and is pinned left, so it stays in place when
			' the grid scrolls sideways.
			Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.TextBox, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The two ID columns are numeric and hidden. Their names come from
			' TaxPayment_NonUSList.Fields constants, and TAXPAYMENTID is also passed to the grid
			' as its key column.
			Grid_Columns.TaxPaymentID = New GridColumn(TaxPayment_NonUSList.Fields.TAXPAYMENTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.TaxReturnID = New GridColumn(TaxPayment_NonUSList.Fields.TAXRETURNID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The visible data columns have View permission and the "TDO Submissions" group. Every
			' argument is positional, so the values must stay in the constructor's parameter
			' order.
			Grid_Columns.TaxTypeName = New GridColumn(TaxPayment_NonUSList.Fields.TAXTYPENAME, ColumnType.TextBox, "Tax Type", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 25, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.CountryName = New GridColumn(TaxPayment_NonUSList.Fields.COUNTRYNAME, ColumnType.TextBox, "Country", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 50, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.TSJTypeName = New GridColumn(TaxPayment_NonUSList.Fields.TSJTYPENAME, ColumnType.TextBox, "Paid By", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 25, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' A vbCrLf in a caption splits the header over two lines. The date is shown and
			' formatted with "dd MMM yyyy", giving a two-digit day, abbreviated month and
			' four-digit year, and it is centred.
			Grid_Columns.TaxDate = New GridColumn(TaxPayment_NonUSList.Fields.TAXDATE, ColumnType.TextBox, "Tax" & vbCrLf & "Payment Date", 90, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
			Grid_Columns.TaxPaymentTypeName = New GridColumn(TaxPayment_NonUSList.Fields.TAXPAYMENTTYPENAME, ColumnType.TextBox, "Payment" & vbCrLf & "or Refund?", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 25, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' These width-5 separator columns sit on each side of the currency code and amount
			' pair, setting it apart from the neighbouring columns.
			Grid_Columns.PreSeparator116812 = New GridColumn("PreSeparator116812", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The caption is an empty string, so this column has a blank header. Right alignment
			' keeps the code next to the amount that follows it.
			Grid_Columns.CurrencyCode = New GridColumn(TaxPayment_NonUSList.Fields.CURRENCYCODE, ColumnType.TextBox, "", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 3, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The amount uses a grouped two-decimal pattern for display and "n2" as its second
			' format. With comma grouping, a value of 1234.5 appears as "1,234.50".
			Grid_Columns.TaxAmt = New GridColumn(TaxPayment_NonUSList.Fields.TAXAMT, ColumnType.Numeric, "Tax Amt", 90, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
			Grid_Columns.PostSeparator116804 = New GridColumn("PostSeparator116804", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ExchangeRateText = New GridColumn(TaxPayment_NonUSList.Fields.EXCHANGERATETEXT, ColumnType.TextBox, "Exchange" & vbCrLf & "Rate", Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, 79, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Only this column sets ColumnSummaryType.Sum, so the grid totals USD amounts alone.
			' For example, rows of 100.25 and 50 sum to 150.25, shown with the same grouped
			' two-decimal pattern.
			Grid_Columns.USDTaxAmt = New GridColumn(TaxPayment_NonUSList.Fields.USDTAXAMT, ColumnType.Numeric, "USD" & vbCrLf & "Tax Amt", 90, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.Sum, "#####,###,###,###,##0.00", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
			' The per-row ">>" button is pinned right, so it stays visible as the grid scrolls. It
			' has Edit permission rather than View, and its name differs from its property name.
			Grid_Columns.EditTaxPayment_NonUSButton = New GridColumn("GRID_EDITTAXPAYMENT_NONUSBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Edit, True, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' The grid takes its columns from the Grid_Columns type and is keyed on TAXPAYMENTID,
			' so each row is identified by its payment ID.
			Grid = New Grids.Grid("Grid", GetType(Grid_Columns), TaxPayment_NonUSList.Fields.TAXPAYMENTID, PermissionType.Edit, False, False, False, False, False, False, "TDO Submissions", False, Nothing, Nothing, Nothing, False, True)
		End Sub


#Region "*** Control Declarations ************************************************************************************************************************************************************"

		Public Property HeaderPanelTitleLabel As Labels.Label Implements IFields.HeaderPanelTitleLabel
		Public Property HeaderPanelSubTitleLabel As Labels.Label Implements IFields.HeaderPanelSubTitleLabel
		''' <summary>
		''' Unlike the title and subtitle, this label is never created in the constructor, so it
		''' stays Nothing until other code assigns it.
		''' </summary>
		Public Property HeaderPanelUserInfoLabel As Labels.Label Implements IFields.HeaderPanelUserInfoLabel

		Public Property AppScreenID As Integer? = 4870

		Public Property MainSaveButton As Buttons.Button
		Public Property MainCancelButton As Buttons.Button

		Public Property Main_AddTaxPayment_NonUSButton As Buttons.Button

		''' <summary>
		''' None of these state values are set in this class. Each starts as Nothing, so code that
		''' reads them must allow for a missing value.
		''' </summary>
		Public Property ClientID As Integer? = Nothing
		Public Property HasTaxPayment_NonUS As Boolean? = Nothing
		Public Property IsNotValidNationality As Boolean? = Nothing
		Public Property TaxReturnID As Integer? = Nothing
		Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
		Public Property VersionNo As Integer? = Nothing

#End Region

#Region "*** Control Instantiations *********************************************************************************************************************************************************"

		Public Property NonUSTaxReturnFileYNAnswerIDComboBox_Label As Labels.Label
		Public Property NonUSTaxReturnFileYNAnswerIDComboBox As ComboBoxes.ComboBox

		Public Property NonUSTaxReturnYNAnswerIDComboBox_Label As Labels.Label
		Public Property NonUSTaxReturnYNAnswerIDComboBox As ComboBoxes.ComboBox

		Public Property NonUSTaxYNAnswerIDComboBox_Label As Labels.Label
		Public Property NonUSTaxYNAnswerIDComboBox As ComboBoxes.ComboBox

		Public Property Grid As Grids.Grid

#End Region

		''' <summary>
		''' The structure has only Shared properties, so every instance of it is empty and the
		''' column objects are shared across the whole process. Each new Fields replaces them,
		''' including for any Fields built earlier.
		''' </summary>
		Friend Structure Grid_Columns
			Public Shared Property COLUMN_ISVALID As GridColumn
			Public Shared Property COLUMN_HASCHANGED As GridColumn
			Public Shared Property COLUMN_ISDELETED As GridColumn
			Public Shared Property COLUMN_ERRORFLAG As GridColumn
			Public Shared Property COLUMN_ERRORBUTTON As GridColumn
			Public Shared Property COLUMN_ERRORTEXT As GridColumn
			Public Shared Property TaxPaymentID As GridColumn
			Public Shared Property TaxReturnID As GridColumn
			Public Shared Property TaxTypeName As GridColumn
			Public Shared Property CountryName As GridColumn
			Public Shared Property TSJTypeName As GridColumn
			Public Shared Property TaxDate As GridColumn
			Public Shared Property TaxPaymentTypeName As GridColumn
			Public Shared Property PreSeparator116812 As GridColumn
			Public Shared Property CurrencyCode As GridColumn
			Public Shared Property TaxAmt As GridColumn
			Public Shared Property PostSeparator116804 As GridColumn
			Public Shared Property ExchangeRateText As GridColumn
			Public Shared Property USDTaxAmt As GridColumn
			Public Shared Property EditTaxPayment_NonUSButton As GridColumn
		End Structure

	End Class
End Namespace
