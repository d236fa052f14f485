' Builds a landscape A4 grid report of legacy projects, filtered by eleven optional criteria given
' to the constructor. The constructor stores the filters, fetches the matching project list
' through the data layer and throws if that fetch did not succeed. GenerateReport wraps the
' fetched data in a RalnoRoReport and adds one grid section whose columns cover the project and
' client, the people assigned to each role, complexity, end point, status at migration and whether
' the project is complete.
Imports RalnoRo
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections

Namespace Reports.LegacyProject.Excel

	Public Class Report
		Implements IReport

		Private _report As RalnoRoReport

		''' <summary>
		''' These filter values are only read in the constructor to fetch the list; a Nothing value
		''' is passed through to the fetch unchanged.
		''' </summary>
		Private ReadOnly _fileHolderUID As Integer?
		Private ReadOnly _clientID As Integer?
		Private ReadOnly _filterTaxYear As Integer?
		Private ReadOnly _projectTypeID As Integer?
		Private ReadOnly _officeID As Integer?
		Private ReadOnly _taxContactUID As Integer?
		Private ReadOnly _adminUID As Integer?
		Private ReadOnly _projectComplexityID As Integer?
		Private ReadOnly _legacyProjectStatusID As Integer?
		Private ReadOnly _teamMemberUID As Integer?
		Private ReadOnly _isConvertible As Boolean

		Private ReadOnly _legacyProject_ListCacheItem As TELRAREL.Common.DAL.Framework.CacheItem

		Public ReadOnly Property DocumentFileName As String = "Legacy Projects Report" Implements IReport.DocumentFileName

		Public Sub New(ByVal FileHolderUID As Integer?, ByVal ClientID As Integer?, ByVal FilterTaxYear As Integer?, ByVal ProjectTypeID As Integer?, ByVal OfficeID As Integer?, ByVal TaxContactUID As Integer?, ByVal AdminUID As Integer?, ByVal ProjectComplexityID As Integer?, ByVal LegacyProjectStatusID As Integer?, ByVal TeamMemberUID As Integer?, ByVal IsConvertible As Boolean)

			_fileHolderUID = FileHolderUID
			_clientID = ClientID
			_filterTaxYear = FilterTaxYear
			_projectTypeID = ProjectTypeID
			_officeID = OfficeID
			_taxContactUID = TaxContactUID
			_adminUID = AdminUID
			_projectComplexityID = ProjectComplexityID
			_legacyProjectStatusID = LegacyProjectStatusID
			_teamMemberUID = TeamMemberUID
			_isConvertible = IsConvertible

			' The arguments here follow the order the list fetch expects, not the constructor's
			' order; since most are Integer?, swapping two would still compile but filter on the
			' wrong field.
			_legacyProject_ListCacheItem = Helpers.RENNONOR.DataLayer.LegacyProject_List.[Get](_adminUID, _fileHolderUID, _projectComplexityID, _projectTypeID, _taxContactUID, _filterTaxYear, _clientID, _officeID, _legacyProjectStatusID, _isConvertible, _teamMemberUID)

			' Throwing here stops construction, so GenerateReport is only reachable with a
			' successfully fetched list.
			If Not _legacyProject_ListCacheItem.Success Then Throw New Structures.CacheItemException(_legacyProject_ListCacheItem)
		End Sub


		Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
			' The report must exist before LegacyProject_ListGrid runs, since that method takes
			' its page type from _report and adds its section there.
			_report = New RalnoRoReport(PageTypes.A4_Landscape, _legacyProject_ListCacheItem.Data)
			LegacyProject_ListGrid()
			Return _report
		End Function


		Private Sub LegacyProject_ListGrid()
			Dim section As New GridSection(_report.PageType, _legacyProject_ListCacheItem.Data)

			' Each AddColumn call binds one data field to a column with its type, horizontal
			' alignment, header text and width; columns appear in the order they are added.
			section.AddColumn(DAL.Silos.LegacyProject_List.Fields.FILEHOLDERUSERDISPLAYNAME, ColumnType.String, , AlignmentH.Left, "File Holder", , , 150)
			section.AddColumn(DAL.Silos.LegacyProject_List.Fields.CLIENTNAME, ColumnType.String, , AlignmentH.Left, "Client", , , 150)
			section.AddColumn(DAL.Silos.LegacyProject_List.Fields.CLIENTREF, ColumnType.String, , AlignmentH.Left, "Client ID", , , 120)
			section.AddColumn(DAL.Silos.LegacyProject_List.Fields.TAXYEARTEXT, ColumnType.String, , AlignmentH.Left, "Tax Year", , , 90)
			section.AddColumn(DAL.Silos.LegacyProject_List.Fields.PROJECTTYPECODE, ColumnType.String, , AlignmentH.Left, "Project Type", , , 90)
			section.AddColumn(DAL.Silos.LegacyProject_List.Fields.PROJECTNAME, ColumnType.String, , AlignmentH.Left, "Project Name", , , 150)
			section.AddColumn(DAL.Silos.LegacyProject_List.Fields.OFFICENAME, ColumnType.String, , AlignmentH.Left, "Office", , , 90)

			' The vbCrLf splits this header over two lines; the columns that follow list the user
			' assigned to each role on the project.
			section.AddColumn(DAL.Silos.LegacyProject_List.Fields.TAXCONTACTUSERDISPLAYNAME, ColumnType.String, , AlignmentH.Left, "Tax Contact" & vbCrLf & "/ Coordinator", , , 150)
			section.AddColumn(DAL.Silos.LegacyProject_List.Fields.ADMINUSERDISPLAYNAME, ColumnType.String, , AlignmentH.Left, "Admin", , , 150)
			section.AddColumn(DAL.Silos.LegacyProject_List.Fields.FRONTLOADERUSERDISPLAYNAME, ColumnType.String, , AlignmentH.Left, "Frontloader", , , 150)
			section.AddColumn(DAL.Silos.LegacyProject_List.Fields.PREPARERUSERDISPLAYNAME, ColumnType.String, , AlignmentH.Left, "Preparer", , , 150)
			section.AddColumn(DAL.Silos.LegacyProject_List.Fields.REVIEWERUSERDISPLAYNAME, ColumnType.String, , AlignmentH.Left, "Reviewer", , , 150)
			section.AddColumn(DAL.Silos.LegacyProject_List.Fields.SIGNERUSERDISPLAYNAME, ColumnType.String, , AlignmentH.Left, "Signer", , , 150)

			section.AddColumn(DAL.Silos.LegacyProject_List.Fields.PROJECTCOMPLEXITYNAME, ColumnType.String, , AlignmentH.Left, "Complexity", , , 90)
			section.AddColumn(DAL.Silos.LegacyProject_List.Fields.ENDPOINTTEXT, ColumnType.String, , AlignmentH.Left, "End Point", , , 150)

			section.AddColumn(DAL.Silos.LegacyProject_List.Fields.PROJECTSTATUS, ColumnType.String, , AlignmentH.Left, "Legacy Status" & vbCrLf & "At Migration", , , 150)

			' Boolean_YesNo with centred alignment shows the flag as a yes or no value rather than
			' as a raw boolean.
			section.AddColumn(DAL.Silos.LegacyProject_List.Fields.ISNOTCOMPLETE, ColumnType.Boolean_YesNo, , AlignmentH.Center, "Not" & vbCrLf & "Complete?", , , 60)

			_report.AddSection(section)
		End Sub
	End Class

End Namespace
