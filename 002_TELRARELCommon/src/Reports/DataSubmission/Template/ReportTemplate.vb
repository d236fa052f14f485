' Renders the real-property rental periods of one tax return into the shared report. It runs only
' when question screen 198 returns data for the return. It loads the simple list of rental
' periods, then fetches each period's detail row and adds a captioned block for each field that
' has a value. The method reads the partial class's shared fields (_taxReturnID, _clientID,
' _taxYear and the rest) and writes only by appending sections to _report.
Option Strict On
Option Explicit On

Imports TELRAREL.Common.DAL.Silos.RalnoRoTypeTables
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers.GeneralHelpers
Imports System.Data.SqlClient
Imports TELRAREL.Common.DAL.Structures
Imports System.Runtime.InteropServices
Imports System.Drawing


Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Primitives

Namespace Reports.DataSubmission.Template
	Partial Public Class Report

#Region "--------------------[P R I V A T E   V A R I A B L E S]--------------------"

#End Region

		''' <summary>
		''' If the question screen comes back empty, nothing is added to the report, not even the
		''' heading.
		''' </summary>
		Private Sub TaxReturn_CapitalGainPropertyRentalPeriod()

			Dim tq As CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 198, Nothing)
			' A failed load throws rather than leaving a half-written section. An empty result is
			' not a failure and just skips the block.
			If Not tq.Success Then Throw New CacheItemException(tq, False, False)
			If Not tq.IsEmpty Then

				' Additional Properties
				Dim rentalPeriodList As CacheItem = RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod_SimpleList.Get(Nothing, _taxReturnID, Nothing)
				' The heading is added only after the list has loaded, so a failed list load
				' leaves no stray heading behind.
				If Not rentalPeriodList.Success Then Throw New CacheItemException(rentalPeriodList, False, False)

				' Descriptive Text Section
				_report.AddTextSection("Real Property Rental Periods", Nothing, AlignmentH.Left, AbstractBorderType.None, True, False, 10.0, Color.Black, Color.LightGray, False, False, False, 0, Nothing, SpacerType.Standard)

				' Periods come out in the order of the list's rows. Each period is loaded with its
				' own detail call.
				For Each defrow As DataRow In rentalPeriodList.Data.Rows
					' A list row with a null id is skipped whole, with no block, spacer or
					' separator line.
					If defrow.Field(Of Integer?)(TaxCapitalGainPropertyRentalPeriod_SimpleList.Fields.TAXCAPITALGAINPROPERTYRENTALPERIODID).HasValue Then

						' Property
						Dim rentalPeriodItem As CacheItem = RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod.Get(defrow.Field(Of Integer?)(TaxCapitalGainPropertyRentalPeriod_SimpleList.Fields.TAXCAPITALGAINPROPERTYRENTALPERIODID), Nothing)
						If Not rentalPeriodItem.Success Then Throw New CacheItemException(rentalPeriodItem, False, False)
						' The detail lookup must return exactly one row. Zero or several rows
						' throw, which is what makes the Rows(0) reads below valid.
						If Not rentalPeriodItem.IsSingleRow Then Throw New CacheItemException(rentalPeriodItem, True, False)

						' Property
						If rentalPeriodItem.Data.Rows(0).Field(Of String)(TaxCapitalGainPropertyRentalPeriod.Fields.PROPERTYSHORTADDRESS) IsNot Nothing Then
							' Each field gets its own non-breaking section: the screen caption
							' first, then the value. A null field adds no section at all.
							Dim nbqPropertyShortAddress As NonBreakingTextSection = New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
							nbqPropertyShortAddress.AddParagraph(CaptionHelper.GetScreenControlCaption(50127, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
							nbqPropertyShortAddress.AddParagraph(rentalPeriodItem.Data.Rows(0).Field(Of String)(TaxCapitalGainPropertyRentalPeriod.Fields.PROPERTYSHORTADDRESS), True, Nothing, Nothing, False, False)
							_report.AddSection(nbqPropertyShortAddress, SpacerType.Standard)
						End If

						' Start 
						If rentalPeriodItem.Data.Rows(0).Field(Of DateTime?)(TaxCapitalGainPropertyRentalPeriod.Fields.STARTDATE) IsNot Nothing Then
							Dim nbqStartDate As NonBreakingTextSection = New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
							nbqStartDate.AddParagraph(CaptionHelper.GetScreenControlCaption(49921, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
							' The date goes through CStr before being passed along with the "dd
							' MMM yyyy" format string.
							nbqStartDate.AddParagraph(CStr(rentalPeriodItem.Data.Rows(0).Field(Of DateTime?)(TaxCapitalGainPropertyRentalPeriod.Fields.STARTDATE).Value), True, Nothing, "{0:dd MMM yyyy}", False, True)
							_report.AddSection(nbqStartDate, SpacerType.Standard)
						End If

						' Finished 
						' This is not required if NULL.
						If rentalPeriodItem.Data.Rows(0).Field(Of DateTime?)(TaxCapitalGainPropertyRentalPeriod.Fields.ENDDATE) IsNot Nothing Then
							Dim nbqFinishedDate As NonBreakingTextSection = New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
							nbqFinishedDate.AddParagraph(CaptionHelper.GetScreenControlCaption(49920, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
							nbqFinishedDate.AddParagraph(CStr(rentalPeriodItem.Data.Rows(0).Field(Of DateTime?)(TaxCapitalGainPropertyRentalPeriod.Fields.ENDDATE).Value), True, Nothing, "{0:dd MMM yyyy}", False, True)
							_report.AddSection(nbqFinishedDate, SpacerType.Standard)
						End If

						' This spacer is added for every period with an id, even if none of its
						' three fields had a value.
						_report.AddVerticalSpacerSection(1, Nothing, False)

						' IsNotLast decides whether a separator line follows, so lines appear
						' between periods rather than after the last one.
						If IsNotLast(defrow) Then _report.AddVerticalLineSection()
					End If
				Next defrow
			End If
		End Sub

	End Class
End Namespace
