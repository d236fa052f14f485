' Builds, in one constructor, every control of a filterable list screen of TDO submissions. It
' creates the header labels, a collapsible filter panel with its buttons, seven filter inputs each
' paired with a caption label, add and export buttons, a single tab and a grid. Grid columns are
' shared properties of a nested holder class, and all of them are assigned before the grid is
' created. The grid is then handed that holder's type, with the submission ID field as its key.
' The configuration passed in is kept in a field and used only to give the tab strip its custom
' key handlers. Because the column properties are shared, each new instance replaces the columns
' set by any earlier one.
Option Explicit On
Option Infer Off
Option Strict On

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security

Imports TELRAREL.Common.DAL.Silos


Namespace TaxReturn.List

	''' <summary>
	''' Only the three header labels are declared against IFields members; every other control is a
	''' plain public property, reachable only through this concrete type.
	''' </summary>
	Public Class Fields
		Implements IFields

		''' <summary>
		''' Set once in the constructor; its only use here is the UseCustomKeyHandlers call at the
		''' end of construction.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		#Region " Constructor "

		''' <summary>
		''' Order matters inside this constructor: the grid columns must be assigned before the Grid
		''' is built from the column holder's type, and GridTab must exist before the TabStrip is
		''' given it.
		''' </summary>
		Public Sub New(
				configuration As Configuration
			)

			_cfg = configuration

			#Region " Declaration of Labels "

			' The title caption is fixed text, while the subtitle label below gets a font and
			' colour but no caption, so it stays empty unless set from outside this class.
			HeaderPanelTitleLabel = New Label With {
				.Font = StyleHelper.GetFont(14),
				.ForeColor = System.Drawing.Color.White,
				.Caption = "TDO Submissions"
			}
			HeaderPanelSubTitleLabel = New Label With {
				.Font = StyleHelper.GetFont(12),
				.ForeColor = System.Drawing.Color.Yellow
			}

			' The caption joins the current user's display name and role with " - ". It is built
			' once here, so it does not follow later changes to the current user. AutoSize is off
			' so that TopRight alignment has a fixed area to align within.
			HeaderPanelUserInfoLabel = New Label With {
				.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
				.AutoSize = False,
				.Font = StyleHelper.GetFont(8.25F),
				.ForeColor = System.Drawing.Color.White,
				.TextAlignment = System.Drawing.ContentAlignment.TopRight
			}

			' The two "Filters" labels differ only in orientation: the vertical one serves the
			' collapsed state of the panel and the horizontal one the expanded state, matching the
			' "<<" and ">>" buttons below.
			FilterPanelExpandedFilterLabel = New Label With {
				.Caption = "Filters",
				.Font = StyleHelper.GetFont(14),
				.ForeColor = System.Drawing.Color.White
			}
			FilterPanelCollapsedFilterLabel = New Label With {
				.Caption = "Filters",
				.Font = StyleHelper.GetFont(14),
				.ForeColor = System.Drawing.Color.White,
				.TextOrientation = System.Windows.Forms.Orientation.Vertical
			}

			FilterPanelCollapseButton = New Button With {
				.Caption = "<<",
				.Height = 29
			}
			FilterPanelExpandButton = New Button With {
				.Caption = ">>",
				.Height = 29
			}
			' In WinForms captions an ampersand marks the access-key letter, so "&Filter" and
			' "C&lear" would use F and L; these letters must not clash with the other captions on
			' the screen (A for Add, X for Export).
			FilterPanelFilterButton = New Button With {
				.Caption = "&Filter",
				.Height = 29
			}
			FilterPanelClearButton = New Button With {
				.Caption = "C&lear",
				.Height = 29
			}
			' Used to show filter validation messages. It starts with no text, in a bold size-8
			' font, and is coloured through explicit ARGB components rather than a named colour.
			Filter_ValidationLabel = New Label With {
				.Caption = "",
				.Font = StyleHelper.GetFont(8, True),
				.ForeColor = System.Drawing.Color.FromArgb(255, 247, 91)
			}

			' These three labels, like the filter combo boxes and their labels below, get a design
			' permission of ReadWrite. The client selector and its label are the exception and get
			' ReadOnly.
			FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
			FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
			Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

			#End Region

			#Region " Declaration of Tabs "

			' The tab's Name "Grid" is the same string passed to the TabStrip constructor at the
			' end. Renaming one without the other breaks that pairing.
			GridTab = New Tab With {
				.Name = "Grid",
				.Caption = "TDO Submissions"
			}
			' The literal "TDO Submissions" is repeated as the security group on this tab, both
			' buttons, every visible column and the grid. A rename has to reach every occurrence.
			GridTab.ControlPermissions.SecurityGroup = "TDO Submissions"

			#End Region

			#Region " Declaration of Buttons "

			' The Add and Export buttons are built the same way except for IsDataAction, which is
			' True here and False for export.
			AddTaxReturn_StartButton = New Button With {
				.Caption = "&Add TDO Submission",
				.Name = "AddTaxReturn_Start",
				.Height = 29,
				.IsDataAction = True
			}

			AddTaxReturn_StartButton.ControlPermissions.SecurityGroup = "TDO Submissions"

			ExportReportButton = New Button With {
				.Caption = "E&xport to Excel",
				.Name = "ExportReport",
				.Height = 29,
				.IsDataAction = False
			}

			ExportReportButton.ControlPermissions.SecurityGroup = "TDO Submissions"

			#End Region

			#Region " Declaration of Filters "

			' Every filter input has IsFilter set and a paired label with IsFilterLabel set. The
			' Name given to each input equals its property name.
			FilterTaxReturnStatusIDFilterComboBox = New ComboBox With {
				.Name = "FilterTaxReturnStatusIDFilterComboBox",
				.IsFilter = True,
				.Height = 23
			}
			FilterTaxReturnStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
			FilterTaxReturnStatusIDFilterComboBox_Label = New Label With {
				.IsFilterLabel = True,
				.ForeColor = System.Drawing.Color.White,
				.Caption = "Status:"
			}
			FilterTaxReturnStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

			' The client filter is a text box rather than a combo box, with a ">>" button beside
			' it. The numeric client value is held separately in the ClientID property.
			ClientIDFilterSelector = New NonMaskedTextBox With {
				.Name = "ClientIDFilterSelector",
				.IsFilter = True,
				.Height = 23
			}
			' Unlike the other filters, the client selector and its label are given ReadOnly
			' design permission.
			ClientIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
			ClientIDFilterSelector_Label = New Label With {
				.IsFilterLabel = True,
				.ForeColor = System.Drawing.Color.White,
				.Caption = "Client:"
			}

			ClientIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
			' This button sets only a caption. It gets no Name, height or permission settings,
			' unlike the other buttons in this constructor.
			ClientIDFilterSelector_Button = New Button With {
				.Caption = ">>"
			}

			TaxYearFilterComboBox = New ComboBox With {
				.Name = "TaxYearFilterComboBox",
				.IsFilter = True,
				.Height = 23
			}
			TaxYearFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
			TaxYearFilterComboBox_Label = New Label With {
				.IsFilterLabel = True,
				.ForeColor = System.Drawing.Color.White,
				.Caption = "Tax Year:"
			}
			TaxYearFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

			TaxReturnTypeIDFilterComboBox = New ComboBox With {
				.Name = "TaxReturnTypeIDFilterComboBox",
				.IsFilter = True,
				.Height = 23
			}
			TaxReturnTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
			TaxReturnTypeIDFilterComboBox_Label = New Label With {
				.IsFilterLabel = True,
				.ForeColor = System.Drawing.Color.White,
				.Caption = "TDO Version:"
			}
			TaxReturnTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

			OfficeIDFilterComboBox = New ComboBox With {
				.Name = "OfficeIDFilterComboBox",
				.IsFilter = True,
				.Height = 23
			}
			OfficeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
			OfficeIDFilterComboBox_Label = New Label With {
				.IsFilterLabel = True,
				.ForeColor = System.Drawing.Color.White,
				.Caption = "Office:"
			}
			OfficeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

			FrontLoaderUIDFilterComboBox = New ComboBox With {
				.Name = "FrontLoaderUIDFilterComboBox",
				.IsFilter = True,
				.Height = 23
			}
			FrontLoaderUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
			FrontLoaderUIDFilterComboBox_Label = New Label With {
				.IsFilterLabel = True,
				.ForeColor = System.Drawing.Color.White,
				.Caption = "Frontloader:"
			}
			FrontLoaderUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

			SalesPersonUIDFilterComboBox = New ComboBox With {
				.Name = "SalesPersonUIDFilterComboBox",
				.IsFilter = True,
				.Height = 23
			}
			SalesPersonUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
			SalesPersonUIDFilterComboBox_Label = New Label With {
				.IsFilterLabel = True,
				.ForeColor = System.Drawing.Color.White,
				.Caption = "Salesperson:"
			}
			SalesPersonUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

			#End Region

			#Region " Declaration of Grids / Grid columns "

			#Region " Hidden Columns "

			' The six COLUMN_ columns use literal names instead of TaxReturn_List field constants.
			' Like every column in this hidden group they carry PermissionType.Hidden and no
			' caption.
			Fields.Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Fields.Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Fields.Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Fields.Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' This is the only hidden column with a width (21) and a pinned position (Left); all
			' the other hidden columns pass Nothing and None.
			Fields.Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Fields.Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The ID columns from here on are typed Number and bound to TaxReturn_List field
			' constants. They hold keys that the visible name columns further down display as
			' text.
			Fields.Grid_Columns.ClientID = New GridColumn(TaxReturn_List.Fields.CLIENTID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Fields.Grid_Columns.FilterTaxReturnStatusID = New GridColumn(TaxReturn_List.Fields.FILTERTAXRETURNSTATUSID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Fields.Grid_Columns.FrontLoaderUID = New GridColumn(TaxReturn_List.Fields.FRONTLOADERUID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Fields.Grid_Columns.OfficeID = New GridColumn(TaxReturn_List.Fields.OFFICEID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Fields.Grid_Columns.SalesPersonUID = New GridColumn(TaxReturn_List.Fields.SALESPERSONUID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' TAXRETURNID is also the key field passed to the Grid constructor below, so this
			' hidden column has to stay defined.
			Fields.Grid_Columns.TaxReturnID = New GridColumn(TaxReturn_List.Fields.TAXRETURNID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Fields.Grid_Columns.TaxReturnTypeID = New GridColumn(TaxReturn_List.Fields.TAXRETURNTYPEID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Fields.Grid_Columns.TrafficLightID = New GridColumn(TaxReturn_List.Fields.TRAFFICLIGHTID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			#End Region

			#Region " Visible Columns "

			' Visible columns take a header caption and a width and are ReadOnly, under the same
			' security group. Tax year is right-aligned, and "################0" prints the number
			' without separators but keeps at least one digit, so 0 shows as "0".
			Fields.Grid_Columns.TaxYear = New GridColumn(TaxReturn_List.Fields.TAXYEAR, ColumnType.Number, "Tax Year", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
			' For the text columns that pass Nothing as width, the eleventh argument carries a
			' number instead (37, 127, 16, 50, 25, 152, 30).
			Fields.Grid_Columns.TaxReturnTypeFullName = New GridColumn(TaxReturn_List.Fields.TAXRETURNTYPEFULLNAME, ColumnType.Text, "TDO Version", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 37, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Fields.Grid_Columns.DisplayName = New GridColumn(TaxReturn_List.Fields.DISPLAYNAME, ColumnType.Text, "Full Name", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 127, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Fields.Grid_Columns.ClientRef = New GridColumn(TaxReturn_List.Fields.CLIENTREF, ColumnType.Text, "Client ID", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 16, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Fields.Grid_Columns.EmailAddress = New GridColumn(TaxReturn_List.Fields.EMAILADDRESS, ColumnType.Text, "Email Address", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' vbCrLf in the caption splits the header over two lines, "No of" and "Files". The
			' "n0" format shows whole numbers with group separators, so 1234 shows as "1,234"
			' under a culture that uses commas.
			Fields.Grid_Columns.TaxReturnFileCount = New GridColumn(TaxReturn_List.Fields.TAXRETURNFILECOUNT, ColumnType.Number, "No of" & vbCrLf & "Files", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			' The only CheckBox column, centred, with a two-line header built the same way as the
			' file count.
			Fields.Grid_Columns.HasProformaData = New GridColumn(TaxReturn_List.Fields.HASPROFORMADATA, ColumnType.CheckBox, "Used" & vbCrLf & "Proforma?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Both date columns are typed Text but carry .NET date format strings: day,
			' abbreviated month and four-digit year, with hours and minutes in 24-hour form added
			' for the submitted column.
			Fields.Grid_Columns.StartedDate = New GridColumn(TaxReturn_List.Fields.STARTEDDATE, ColumnType.Text, "Started Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
			Fields.Grid_Columns.ConfirmedDateTime = New GridColumn(TaxReturn_List.Fields.CONFIRMEDDATETIME, ColumnType.Text, "Submitted Date/Time", 140, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
			Fields.Grid_Columns.OfficeName = New GridColumn(TaxReturn_List.Fields.OFFICENAME, ColumnType.Text, "Office", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Fields.Grid_Columns.FrontLoaderUserDisplayName = New GridColumn(TaxReturn_List.Fields.FRONTLOADERUSERDISPLAYNAME, ColumnType.Text, "Frontloader", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 152, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Fields.Grid_Columns.TaxReturnStatusName = New GridColumn(TaxReturn_List.Fields.TAXRETURNSTATUSNAME, ColumnType.Text, "Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 30, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The two button columns are the only visible ones pinned Right and given ReadWrite.
			' Their names are literals, not TaxReturn_List field constants, because they display
			' no data field.
			Fields.Grid_Columns.EditTaxReturnFileButton = New GridColumn("GRID_EDITTAXRETURNFILEBUTTON", ColumnType.Button, "Files >>", 68, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' This column differs from the Files button column in its seventh argument, which is
			' True here and False in every other column.
			Fields.Grid_Columns.EditTaxReturnButton = New GridColumn("GRID_EDITTAXRETURNBUTTON", ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.ReadWrite, True, False, False, False, Nothing, Nothing, Nothing, "TDO Submissions", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			#End Region

			' The grid gets the column holder's type rather than column instances, with
			' TAXRETURNID as its key field. All the shared column properties are assigned above
			' this line, so they are set before the grid is constructed.
			Grid = New Grid("Grid", GetType(Fields.Grid_Columns), TaxReturn_List.Fields.TAXRETURNID, PermissionType.ReadWrite, False, False, True, False, False, False, "TDO Submissions", False, Nothing, Nothing, Nothing, False, False)

			#End Region

			' A strip with one tab; the second argument "Grid" matches GridTab's Name.
			Tabs = New TabStrip(New List(Of Tab)(New Tab() {
				GridTab
			}), "Grid")
			' The only place the stored configuration is used.
			Tabs.UseCustomKeyHandlers(_cfg)
		End Sub

		#End Region

		#Region " Properties "

		''' <summary>
		''' Only these three header labels implement IFields members; every property after them is
		''' specific to this class.
		''' </summary>
		Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel

		Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel

		Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

		''' <summary>
		''' All these properties are auto-implemented and assigned once in the constructor. Because
		''' they have public setters, consumers can replace the control instances afterwards.
		''' </summary>
		Public Property FilterPanelClearButton As Button

		Public Property FilterPanelFilterButton As Button

		Public Property FilterPanelExpandedFilterLabel As Label
		Public Property FilterPanelCollapsedFilterLabel As Label

		Public Property FilterPanelCollapseButton As Button
		Public Property FilterPanelExpandButton As Button

		Public Property Filter_ValidationLabel As Label

		''' <summary>
		''' Starts at 4141 for every instance; nothing in this class changes it.
		''' </summary>
		Public Property AppScreenID As Integer? = 4141

		Public Property Tabs As TabStrip

		Public Property GridTab As Tab

		Public Property AddTaxReturn_StartButton As Button

		Public Property ExportReportButton As Button

		Public Property FilterTaxReturnStatusIDFilterComboBox As ComboBox
		Public Property FilterTaxReturnStatusIDFilterComboBox_Label As Label

		Public Property ClientIDFilterSelector As NonMaskedTextBox
		''' <summary>
		''' Nothing in this class assigns ClientID, so it stays Nothing until outside code sets it.
		''' </summary>
		Public Property ClientID As Integer?
		Public Property ClientIDFilterSelector_Button As Button
		Public Property ClientIDFilterSelector_Label As Label

		Public Property TaxYearFilterComboBox As ComboBox
		Public Property TaxYearFilterComboBox_Label As Label

		Public Property TaxReturnTypeIDFilterComboBox As ComboBox
		Public Property TaxReturnTypeIDFilterComboBox_Label As Label

		Public Property OfficeIDFilterComboBox As ComboBox
		Public Property OfficeIDFilterComboBox_Label As Label

		Public Property FrontLoaderUIDFilterComboBox As ComboBox
		Public Property FrontLoaderUIDFilterComboBox_Label As Label

		Public Property SalesPersonUIDFilterComboBox As ComboBox
		Public Property SalesPersonUIDFilterComboBox_Label As Label

		Public Property Grid As Grid

		#End Region

		#Region " Grid Columns "

		''' <summary>
		''' Holds one shared GridColumn per grid column. Because the properties are Shared rather
		''' than per instance, a second Fields instance overwrites the columns set by the first.
		''' </summary>
		Friend NotInheritable Class Grid_Columns

			''' <summary>
			''' The names of these properties match the assignments in the constructor one for one,
			''' and the grid receives this class's type. Adding a column here without assigning it
			''' in the constructor leaves it as Nothing.
			''' </summary>
			Public Shared Property COLUMN_ISVALID As GridColumn
			Public Shared Property COLUMN_HASCHANGED As GridColumn
			Public Shared Property COLUMN_ISDELETED As GridColumn
			Public Shared Property COLUMN_ERRORFLAG As GridColumn
			Public Shared Property COLUMN_ERRORBUTTON As GridColumn
			Public Shared Property COLUMN_ERRORTEXT As GridColumn
			Public Shared Property ClientID As GridColumn
			Public Shared Property FilterTaxReturnStatusID As GridColumn
			Public Shared Property FrontLoaderUID As GridColumn
			Public Shared Property OfficeID As GridColumn
			Public Shared Property SalesPersonUID As GridColumn
			Public Shared Property TaxReturnID As GridColumn
			Public Shared Property TaxReturnTypeID As GridColumn
			Public Shared Property TrafficLightID As GridColumn
			Public Shared Property TaxYear As GridColumn
			Public Shared Property TaxReturnTypeFullName As GridColumn
			Public Shared Property DisplayName As GridColumn
			Public Shared Property ClientRef As GridColumn
			Public Shared Property EmailAddress As GridColumn
			Public Shared Property TaxReturnFileCount As GridColumn
			Public Shared Property HasProformaData As GridColumn
			Public Shared Property StartedDate As GridColumn
			Public Shared Property ConfirmedDateTime As GridColumn
			Public Shared Property OfficeName As GridColumn
			Public Shared Property FrontLoaderUserDisplayName As GridColumn
			Public Shared Property TaxReturnStatusName As GridColumn
			Public Shared Property EditTaxReturnFileButton As GridColumn
			Public Shared Property EditTaxReturnButton As GridColumn

		End Class

		#End Region

	End Class

End Namespace
