' Appends the residential-address part of a tax return to the shared report, reading the return,
' client and workflow values from fields of the partial class. It first checks question-screen
' data for the return and stops silently if that is empty. Otherwise it adds a heading, loads the
' single address row and adds one captioned section for each populated column. Id columns are
' resolved to display names through further lookups. Every lookup failure is raised as
' CacheItemException, and the output always ends with a vertical spacer.
Imports System.Drawing
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Enums
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Structures
Imports TELRAREL.Common.Helpers

Namespace Reports.DataSubmission.Template

	Partial Public Class Report
		Implements IReport

		''' <summary>
		''' Must run after _report, _taxReturnID, _clientID, _taxReturnTypeID, _taxYear,
		''' _inclSpouse_IsYes and _workflowTypeID are set. It adds sections to _report in the order
		''' of the If blocks below, so reordering those blocks changes the printed order.
		''' </summary>
		Private Sub TaxReturn_ResidentialAddress()
			Dim dt = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 75)
			If Not dt.Success Then Throw New Structures.CacheItemException(dt)

			' An empty result skips the whole part, heading and spacer included, so an unanswered
			' screen leaves nothing in the report.
			If dt.IsEmpty Then Exit Sub

			_report.AddTextSection("Residential Address", , , , True, , 10, Color.Black, Color.LightGray)

			Dim dt_Residential = RENNONOR.DataLayer.TaxReturn_ResidentialAddress.Get(_taxReturnID)
			If Not dt_Residential.Success Then Throw New Structures.CacheItemException(dt_Residential)
			' Exactly one address row is required; zero or several rows throw, so every later
			' Rows(0) read has a row to read.
			If Not dt_Residential.IsSingleRow Then Throw New Structures.CacheItemException(dt_Residential, True)

			_report.AddTextSection(CaptionHelper.GetViewCellCaption(33892, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), , , , , , 10, , , True)

			' Set by any block that adds a field section; when it stays False, a placeholder line
			' is added instead.
			Dim blnHasResidentialAddressRows As Boolean = False
			' Field(Of String) yields Nothing for a DBNull column, so null columns are skipped,
			' but an empty string still passes and prints its caption with a blank value.
			If dt_Residential.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_ResidentialAddress.Fields.RESIDENTIALAPARTMENTNO) IsNot Nothing Then
				' Each field gets its own section with two paragraphs: the caption first, then the
				' value, which passes True as the second argument.
				Dim tsRAPT As New NonBreakingTextSection(_report.PageType)
				blnHasResidentialAddressRows = True

				tsRAPT.AddParagraph(CaptionHelper.GetScreenControlCaption(49753, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True))
				tsRAPT.AddParagraph(dt_Residential.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_ResidentialAddress.Fields.RESIDENTIALAPARTMENTNO), True)

				_report.AddSection(tsRAPT)
			End If

			If dt_Residential.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_ResidentialAddress.Fields.RESIDENTIALSTREETADDRESS) IsNot Nothing Then
				Dim tsRSAD As New NonBreakingTextSection(_report.PageType)
				blnHasResidentialAddressRows = True

				tsRSAD.AddParagraph(CaptionHelper.GetScreenControlCaption(36940, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True))
				tsRSAD.AddParagraph(dt_Residential.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_ResidentialAddress.Fields.RESIDENTIALSTREETADDRESS), True)

				_report.AddSection(tsRSAD)
			End If

			If dt_Residential.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_ResidentialAddress.Fields.RESIDENTIALTOWN) IsNot Nothing Then
				Dim tsRTWN As New NonBreakingTextSection(_report.PageType)
				blnHasResidentialAddressRows = True

				tsRTWN.AddParagraph(CaptionHelper.GetScreenControlCaption(36946, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True))
				tsRTWN.AddParagraph(dt_Residential.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_ResidentialAddress.Fields.RESIDENTIALTOWN), True)

				_report.AddSection(tsRTWN)
			End If

			' Integer? columns hold ids, and HasValue filters out nulls. The id is turned into a
			' name by a lookup that must return one row. If it does not, the throw happens after
			' the caption paragraph was added but before the section reaches _report, so nothing
			' partial is printed.
			If dt_Residential.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_ResidentialAddress.Fields.RESIDENTIALCOUNTRYID).HasValue Then
				Dim tsRCNT As New NonBreakingTextSection(_report.PageType)
				blnHasResidentialAddressRows = True

				tsRCNT.AddParagraph(CaptionHelper.GetScreenControlCaption(36943, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True))
				Dim dt_Country = RENNONOR.DataLayer.Country.Get(dt_Residential.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_ResidentialAddress.Fields.RESIDENTIALCOUNTRYID))
				If Not dt_Country.Success Then Throw New Structures.CacheItemException(dt_Country)
				If Not dt_Country.IsSingleRow Then Throw New Structures.CacheItemException(dt_Country, True)
				tsRCNT.AddParagraph(dt_Country.Data.Rows(0).Field(Of String)(DAL.Silos.Country.Fields.COUNTRYNAME), True)

				_report.AddSection(tsRCNT)
			End If

			If dt_Residential.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_ResidentialAddress.Fields.RESIDENTIALCOUNTY) IsNot Nothing Then
				Dim tsRCTY As New NonBreakingTextSection(_report.PageType)
				blnHasResidentialAddressRows = True

				tsRCTY.AddParagraph(CaptionHelper.GetScreenControlCaption(36944, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True))
				tsRCTY.AddParagraph(dt_Residential.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_ResidentialAddress.Fields.RESIDENTIALCOUNTY), True)

				_report.AddSection(tsRCTY)
			End If

			' Follows the same id-to-name pattern as the country block, using the US state lookup
			' and its name column.
			If dt_Residential.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_ResidentialAddress.Fields.RESIDENTIALUSSTATEID).HasValue Then
				Dim tsRUSS As New NonBreakingTextSection(_report.PageType)
				blnHasResidentialAddressRows = True

				tsRUSS.AddParagraph(CaptionHelper.GetScreenControlCaption(37657, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True))
				Dim dt_USState = RENNONOR.DataLayer.USState.Get(dt_Residential.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_ResidentialAddress.Fields.RESIDENTIALUSSTATEID))
				If Not dt_USState.Success Then Throw New Structures.CacheItemException(dt_USState)
				If Not dt_USState.IsSingleRow Then Throw New Structures.CacheItemException(dt_USState, True)
				tsRUSS.AddParagraph(dt_USState.Data.Rows(0).Field(Of String)(DAL.Silos.USState.Fields.USSTATENAME), True)

				_report.AddSection(tsRUSS)
			End If

			If dt_Residential.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_ResidentialAddress.Fields.RESIDENTIALPOSTCODE) IsNot Nothing Then
				Dim tsRPST As New NonBreakingTextSection(_report.PageType)
				blnHasResidentialAddressRows = True

				tsRPST.AddParagraph(CaptionHelper.GetScreenControlCaption(36945, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True))
				tsRPST.AddParagraph(dt_Residential.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_ResidentialAddress.Fields.RESIDENTIALPOSTCODE), True)

				_report.AddSection(tsRPST)
			End If

			' Follows the same id-to-name pattern as the country block, using the residence type
			' lookup.
			If dt_Residential.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_ResidentialAddress.Fields.RESIDENCETYPEID).HasValue Then
				Dim tsRDTY As New NonBreakingTextSection(_report.PageType)
				blnHasResidentialAddressRows = True

				tsRDTY.AddParagraph(CaptionHelper.GetScreenControlCaption(44586, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True))
				Dim dt_ResidenceType = RENNONOR.DataLayer.ResidenceType.Get(dt_Residential.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_ResidentialAddress.Fields.RESIDENCETYPEID))
				If Not dt_ResidenceType.Success Then Throw New Structures.CacheItemException(dt_ResidenceType)
				If Not dt_ResidenceType.IsSingleRow Then Throw New Structures.CacheItemException(dt_ResidenceType, True)
				tsRDTY.AddParagraph(dt_ResidenceType.Data.Rows(0).Field(Of String)(DAL.Silos.ResidenceType.Fields.RESIDENCETYPENAME), True)

				_report.AddSection(tsRDTY)
			End If

			' Reached with the flag False only when the address row exists but every checked
			' column is null. The heading and view caption are then followed by this placeholder.
			If Not blnHasResidentialAddressRows Then _report.AddTextSection("No answers provided")

			' Added on both the populated and the placeholder paths, but not on the early exit
			' above.
			_report.AddVerticalSpacerSection()
		End Sub

	End Class

End Namespace
