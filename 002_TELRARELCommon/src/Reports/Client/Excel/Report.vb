' Produces an A4 landscape grid listing clients, filtered by search text, office, affiliation, tax
' contact, admin, salesperson and an active flag. The constructor stores the filters, runs the
' Client_List query once and throws a CacheItemException when it does not succeed, so
' GenerateReport only works on a successful result. GenerateReport creates a new report over that
' data, and Client_ListGrid attaches a single grid section with fourteen columns. The document
' file name is a fixed literal rather than a constructor argument.
Namespace Reports.Client.Excel
	Public Class Report
		Implements RalnoRo.Reporting.Interfaces.IReport

#Region " Declarations "

		''' <summary>
		''' Created anew on each GenerateReport call; Client_ListGrid depends on it already being
		''' set when it runs.
		''' </summary>
		Private _report As RalnoRo.Reporting.Rendering.RalnoRoReport

		' Declarations to be passed in
		Private ReadOnly _dBSearchText As String
		Private ReadOnly _officeID As System.Int32?
		Private ReadOnly _affiliationID As System.Int32?
		Private ReadOnly _taxContactUID As System.Int32?
		Private ReadOnly _adminUID As System.Int32?
		Private ReadOnly _salespersonUID As System.Int32?
		''' <summary>
		''' A plain Boolean, unlike the nullable ID filters, so a caller cannot leave the active
		''' filter unset.
		''' </summary>
		Private ReadOnly _isActive As System.Boolean

		''' <summary>
		''' Fetched once in the constructor; the report and the grid both bind to its Data, so the
		''' rows reflect the moment of construction, not the moment GenerateReport is called.
		''' </summary>
		Private ReadOnly _client_ListCacheItem As TELRAREL.Common.DAL.Framework.CacheItem
		Public ReadOnly Property DocumentFileName As String _
		Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName


#End Region

#Region " Constructors "

		''' <summary>
		''' Takes no file name, unlike the import-log report; DocumentFileName is always set to the
		''' same literal.
		''' </summary>
		Public Sub New(DBSearchText As String, OfficeID As System.Int32?, AffiliationID As System.Int32?, TaxContactUID As System.Int32?, AdminUID As System.Int32?, SalespersonUID As System.Int32?, IsActive As System.Boolean)

			' Save off the constructor arguments
			Me.DocumentFileName = "Clients Report"
			_dBSearchText = DBSearchText
			_officeID = OfficeID
			_affiliationID = AffiliationID
			_taxContactUID = TaxContactUID
			_adminUID = AdminUID
			_salespersonUID = SalespersonUID
			_isActive = IsActive
			' Get takes the filters in a different positional order from this constructor: admin
			' before affiliation, office after affiliation, salesperson before tax contact. All
			' the IDs are Int32?, so swapping two of them still compiles and quietly filters on
			' the wrong field.
			_client_ListCacheItem = TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_List.Get(_dBSearchText, _adminUID, _affiliationID, _officeID, _salespersonUID, _taxContactUID, _isActive)
			' Throwing here stops a failed query from turning into a report built on unusable data
			' later.
			If Not _client_ListCacheItem.Success Then Throw New TELRAREL.Common.Structures.CacheItemException(_client_ListCacheItem, False, False)
		End Sub

#End Region

#Region " GenerateReport "

		Public Function GenerateReport() As RalnoRo.Reporting.Rendering.RalnoRoReport _
		Implements RalnoRo.Reporting.Interfaces.IReport.GenerateReport

			' Must precede Client_ListGrid, which reads _report.PageType and adds its section to
			' this instance.
			_report = New RalnoRo.Reporting.Rendering.RalnoRoReport(RalnoRo.Reporting.Constants.PageTypes.A4_Landscape, _client_ListCacheItem.Data)

			Client_ListGrid()
			Return _report

		End Function

#End Region

#Region " Client_ListGrid "

		Private Sub Client_ListGrid()
			' This grid shows all the clients
			Dim gridSection As RalnoRo.Reporting.Sections.GridSection
			' The argument list is identical to the import-log report's grid, so border and layout
			' settings are shared between the two only by copying.
			gridSection = New RalnoRo.Reporting.Sections.GridSection(_report.PageType, _client_ListCacheItem.Data, RalnoRo.Reporting.Constants.AbstractBorderType.Outer Or RalnoRo.Reporting.Constants.AbstractBorderType.Inner, False, 8, False, Nothing, False, False, "Total", Nothing, Nothing, Nothing, False, Nothing, False, False)
			gridSection.AddColumn(TELRAREL.Common.DAL.Silos.Client_List.Fields.CLIENTNAME,
								  RalnoRo.Reporting.Constants.ColumnType.Text,
								  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
								  RalnoRo.Reporting.Constants.AlignmentH.Left,
								  "Client Name",
								  "",
								  Nothing,
								  150,
								  Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
			gridSection.AddColumn(TELRAREL.Common.DAL.Silos.Client_List.Fields.CLIENTREF,
								  RalnoRo.Reporting.Constants.ColumnType.Text,
								  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
								  RalnoRo.Reporting.Constants.AlignmentH.Left,
								  "Client ID",
								  "",
								  Nothing,
								  90,
								  Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
			gridSection.AddColumn(TELRAREL.Common.DAL.Silos.Client_List.Fields.EMAILADDRESS,
								  RalnoRo.Reporting.Constants.ColumnType.Text,
								  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
								  RalnoRo.Reporting.Constants.AlignmentH.Left,
								  "Email Address",
								  "",
								  Nothing,
								  150,
								  Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
			gridSection.AddColumn(TELRAREL.Common.DAL.Silos.Client_List.Fields.OFFICENAME,
								  RalnoRo.Reporting.Constants.ColumnType.Text,
								  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
								  RalnoRo.Reporting.Constants.AlignmentH.Left,
								  "Office",
								  "",
								  Nothing,
								  90,
								  Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
			' The affiliation name field is shown under the header 'Company'.
			gridSection.AddColumn(TELRAREL.Common.DAL.Silos.Client_List.Fields.AFFILIATIONNAME,
								  RalnoRo.Reporting.Constants.ColumnType.Text,
								  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
								  RalnoRo.Reporting.Constants.AlignmentH.Left,
								  "Company",
								  "",
								  Nothing,
								  150,
								  Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
			' vbCrLf splits the header text onto two lines within a single header; the Yes/No and
			' count headers below do the same.
			gridSection.AddColumn(TELRAREL.Common.DAL.Silos.Client_List.Fields.TAXCONTACTUSERDISPLAYNAME,
								  RalnoRo.Reporting.Constants.ColumnType.Text,
								  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
								  RalnoRo.Reporting.Constants.AlignmentH.Left,
								  "Tax Contact" & vbCrLf & "/ Coordinator",
								  "",
								  Nothing,
								  150,
								  Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
			gridSection.AddColumn(TELRAREL.Common.DAL.Silos.Client_List.Fields.ADMINUSERDISPLAYNAME,
								  RalnoRo.Reporting.Constants.ColumnType.Text,
								  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
								  RalnoRo.Reporting.Constants.AlignmentH.Left,
								  "Admin",
								  "",
								  Nothing,
								  150,
								  Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
			gridSection.AddColumn(TELRAREL.Common.DAL.Silos.Client_List.Fields.SALESPERSONUSERDISPLAYNAME,
								  RalnoRo.Reporting.Constants.ColumnType.Text,
								  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
								  RalnoRo.Reporting.Constants.AlignmentH.Left,
								  "Salesperson",
								  "",
								  Nothing,
								  150,
								  Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
			' HASUSER and HASTWOFACTOR are YesNo columns that pass Nothing where the import-log
			' report's suppress column passes a string.
			gridSection.AddColumn(TELRAREL.Common.DAL.Silos.Client_List.Fields.HASUSER,
								  RalnoRo.Reporting.Constants.ColumnType.YesNo,
								  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
								  RalnoRo.Reporting.Constants.AlignmentH.Center,
								  "Web" & vbCrLf & "User?",
								  "",
								  Nothing,
								  60,
								  Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
			gridSection.AddColumn(TELRAREL.Common.DAL.Silos.Client_List.Fields.HASTWOFACTOR,
								  RalnoRo.Reporting.Constants.ColumnType.YesNo,
								  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
								  RalnoRo.Reporting.Constants.AlignmentH.Center,
								  "Two" & vbCrLf & "Factor?",
								  "",
								  Nothing,
								  60,
								  Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
			' '{0:n0}' shows a number with group separators and no decimals, so 1234 appears as
			' 1,234 under a culture that groups with commas. The summary type is None, so no total
			' is requested for these counts.
			gridSection.AddColumn(TELRAREL.Common.DAL.Silos.Client_List.Fields.PROJECTCOUNT,
								  RalnoRo.Reporting.Constants.ColumnType.Number,
								  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
								  RalnoRo.Reporting.Constants.AlignmentH.Right,
								  "No of" & vbCrLf & "Projects",
								  "",
								  Nothing,
								  60,
								  Nothing, Nothing, "{0:n0}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
			gridSection.AddColumn(TELRAREL.Common.DAL.Silos.Client_List.Fields.TAXRETURNCOUNT,
								  RalnoRo.Reporting.Constants.ColumnType.Number,
								  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
								  RalnoRo.Reporting.Constants.AlignmentH.Right,
								  "No of" & vbCrLf & "TDO",
								  "",
								  Nothing,
								  60,
								  Nothing, Nothing, "{0:n0}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
			' The last of three count columns sharing the same width of 60, the n0 format and
			' right alignment.
			gridSection.AddColumn(TELRAREL.Common.DAL.Silos.Client_List.Fields.LEGACYPROJECTCOUNT,
								  RalnoRo.Reporting.Constants.ColumnType.Number,
								  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
								  RalnoRo.Reporting.Constants.AlignmentH.Right,
								  "No of " & vbCrLf & "Legacy Projects",
								  "",
								  Nothing,
								  60,
								  Nothing, Nothing, "{0:n0}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
			' All fourteen columns have fixed widths, which sum to 1,470: six of 150, three of 90
			' and five of 60.
			gridSection.AddColumn(TELRAREL.Common.DAL.Silos.Client_List.Fields.USERSTATUSNAME,
								  RalnoRo.Reporting.Constants.ColumnType.Text,
								  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
								  RalnoRo.Reporting.Constants.AlignmentH.Left,
								  "User Status",
								  "",
								  Nothing,
								  90,
								  Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

			' Attaches the finished grid with a twice-row-height spacer; it is the only section
			' added, so the report contains just this table.
			_report.AddSection(gridSection, RalnoRo.Reporting.Constants.SpacerType.twiceRowHeight)

		End Sub

#End Region

	End Class


End Namespace
