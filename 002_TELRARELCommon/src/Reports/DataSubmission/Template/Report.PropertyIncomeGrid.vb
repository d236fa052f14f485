' Renders the rental-property block of a data-submission report as part of the partial Report
' class, writing into the shared _report document and reading the shared fields _taxReturnID,
' _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes and _workflowTypeID. The single method
' first checks a question-screen cache item for the return and writes nothing when that item is
' empty. Otherwise it adds a heading, lists the return's properties and loads each property's full
' record. For every non-null field it appends one section holding a screen caption and the value,
' looking up display names for ID fields through further data-layer calls. Any failed or
' non-single lookup throws CacheItemException, so sections already added stay but nothing further
' is written.
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Rendering
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports System.Drawing

Namespace Reports.DataSubmission.Template
	Partial Public Class Report
		Implements IReport


#Region "TaxReturn Income"

#Region "TaxReturn Property Income"

		''' <summary>
		''' Output goes only through _report, in the order the blocks appear below, so moving a
		''' block changes the printed order of fields. Every caption is resolved from the shared
		''' client, return-type, year, spouse and workflow fields, so their current values decide
		''' the wording.
		''' </summary>
		Private Sub TaxReturn_PropertyIncomeGrid()

			' The question-screen item for this return under the fixed ID 70 acts only as a gate:
			' its Success and IsEmpty flags are read and its rows never are.
			Dim ci1 As CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 70, Nothing)
			' A failed fetch is treated as an error, distinct from an empty result, and throws
			' instead of skipping the section.
			If Not ci1.Success Then
				Throw New CacheItemException(ci1)
			End If

			' When the gate item is empty nothing at all is written, not even the heading, so a
			' return without this screen data leaves no trace in the report.
			If Not ci1.IsEmpty Then

				' Only the TAXPROPERTYID column of this list is read; the details come from a
				' separate per-property fetch inside the loop.
				Dim ci As CacheItem = RENNONOR.DataLayer.TaxProperty_SimpleList.Get(Nothing, _taxReturnID, False, False, Nothing)
				If Not ci.Success Then
					Throw New CacheItemException(ci)
				End If

				' The heading is added once, before the loop, so it appears even when the property
				' list has no rows.
				_report.AddTextSection("Rental Property Details", bold:=True, fontSize:=10, color:=Color.Black, background:=Color.LightGray)

				' Each list row yields at most one property block, and the row order of the list
				' sets the order of the blocks.
				For Each row As DataRow In ci.Data.Rows
					Dim taxPropertyID As Integer? = row.Field(Of Integer?)(TaxProperty_SimpleList.Fields.TAXPROPERTYID)
					' Rows whose ID is null are skipped whole: no fields, no exchange-rate note,
					' no spacer and no separator line.
					If taxPropertyID.HasValue Then
						' The full record must hold exactly one row, because every field below
						' reads Rows(0) directly.
						Dim ci3 As CacheItem = RENNONOR.DataLayer.TaxProperty.Get(row.Field(Of Integer?)(TaxProperty_SimpleList.Fields.TAXPROPERTYID), Nothing)
						If Not ci3.Success Then
							Throw New CacheItemException(ci3)
						End If
						' A non-single result throws with the extra True argument, which sets it
						' apart from the plain failure thrown just above.
						If Not ci3.IsSingleRow Then
							Throw New CacheItemException(ci3, True)
						End If
						' Each field from here on follows one pattern: a null column leaves the
						' field out entirely; otherwise a new section gets the caption paragraph
						' (passed False) and then the value paragraph (passed True), and only then
						' joins the report.
						If ci3.Data.Rows(0).Field(Of String)(TaxProperty.Fields.PROPERTYFULLADDRESS) IsNot Nothing Then
							Dim nb3 = New NonBreakingTextSection(_report.PageType)
							nb3.AddParagraph(CaptionHelper.GetScreenControlCaption(47246, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
							nb3.AddParagraph(ci3.Data.Rows(0).Field(Of String)(TaxProperty.Fields.PROPERTYFULLADDRESS), True, Nothing, Nothing, False, False)
							_report.AddSection(nb3)
						End If
						' ID columns are shown by name: the ID is looked up and its name column is
						' printed instead of the raw number.
						If ci3.Data.Rows(0).Field(Of Integer?)(TaxProperty.Fields.TSJTYPEID) IsNot Nothing Then
							Dim nb4 = New NonBreakingTextSection(_report.PageType)
							nb4.AddParagraph(CaptionHelper.GetScreenControlCaption(44636, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
							' The caption is already in nb4 before this lookup, but nb4 reaches
							' the report only after both checks pass, so a failed lookup throws
							' without adding a half-filled section.
							Dim ci4 As CacheItem = RENNONOR.DataLayer.TSJType.Get(ci3.Data.Rows(0).Field(Of Integer?)(TaxProperty.Fields.TSJTYPEID), False, Nothing)
							If Not ci4.Success Then
								Throw New CacheItemException(ci4)
							End If
							' Same single-row rule as the property record, since Rows(0) is read
							' right after.
							If Not ci4.IsSingleRow Then
								Throw New CacheItemException(ci4, True)
							End If
							nb4.AddParagraph(ci4.Data.Rows(0).Field(Of String)(TSJType.Fields.TSJTYPENAME), True, Nothing, Nothing, False, False)
							_report.AddSection(nb4)
						End If
						' The shared-ownership answer is resolved through the YNAnswer table like
						' the other yes/no fields further down.
						If ci3.Data.Rows(0).Field(Of Integer?)(TaxProperty.Fields.SHAREDOWNERSHIPYNANSWERID) IsNot Nothing Then
							Dim nb5 = New NonBreakingTextSection(_report.PageType)
							nb5.AddParagraph(CaptionHelper.GetScreenControlCaption(36664, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
							' YNAnswer.Get takes the ID as its second argument, unlike the
							' TSJType, TaxRelationship and Currency lookups, where the ID comes
							' first.
							Dim ci5 As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, ci3.Data.Rows(0).Field(Of Integer?)(TaxProperty.Fields.SHAREDOWNERSHIPYNANSWERID), False, Nothing)
							If Not ci5.Success Then
								Throw New CacheItemException(ci5)
							End If
							If Not ci5.IsSingleRow Then
								Throw New CacheItemException(ci5, True)
							End If
							nb5.AddParagraph(ci5.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)
							_report.AddSection(nb5)
						End If
						' The relationship is printed by name; the free-text relationship below is
						' a separate column and is shown independently, so both can appear for one
						' property.
						If ci3.Data.Rows(0).Field(Of Integer?)(TaxProperty.Fields.TAXRELATIONSHIPID) IsNot Nothing Then
							Dim nb6 = New NonBreakingTextSection(_report.PageType)
							nb6.AddParagraph(CaptionHelper.GetScreenControlCaption(36666, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
							Dim ci6 As CacheItem = RENNONOR.DataLayer.TaxRelationship.Get(ci3.Data.Rows(0).Field(Of Integer?)(TaxProperty.Fields.TAXRELATIONSHIPID), False, Nothing)
							If Not ci6.Success Then
								Throw New CacheItemException(ci6)
							End If
							If Not ci6.IsSingleRow Then
								Throw New CacheItemException(ci6, True)
							End If
							nb6.AddParagraph(ci6.Data.Rows(0).Field(Of String)(TaxRelationship.Fields.TAXRELATIONSHIPNAME), True, Nothing, Nothing, False, False)
							_report.AddSection(nb6)
						End If
						' Text columns are printed as stored, with no format string; only a null
						' value leaves them out, so an empty string still produces a section.
						If ci3.Data.Rows(0).Field(Of String)(TaxProperty.Fields.OTHERRELATIONSHIPTEXT) IsNot Nothing Then
							Dim nb7 = New NonBreakingTextSection(_report.PageType)
							nb7.AddParagraph(CaptionHelper.GetScreenControlCaption(36656, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
							nb7.AddParagraph(ci3.Data.Rows(0).Field(Of String)(TaxProperty.Fields.OTHERRELATIONSHIPTEXT), True, Nothing, Nothing, False, False)
							_report.AddSection(nb7)
						End If
						' Number values are turned to text with CStr and passed with a format
						' string and a True fifth argument; the date values below pass False then
						' True instead, and what these flags do is decided inside AddParagraph.
						If ci3.Data.Rows(0).Field(Of Decimal?)(TaxProperty.Fields.OWNERSHIPPERCENT) IsNot Nothing Then
							Dim nb8 = New NonBreakingTextSection(_report.PageType)
							nb8.AddParagraph(CaptionHelper.GetScreenControlCaption(36657, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
							' The p2 pattern is the .NET percent format, which scales by 100:
							' applied to the number 0.25 it gives 25.00% in en-US culture.
							nb8.AddParagraph(CStr(ci3.Data.Rows(0).Field(Of Decimal?)(TaxProperty.Fields.OWNERSHIPPERCENT).Value), True, Nothing, "{0:p2}", True, False)
							_report.AddSection(nb8)
						End If
						' This resident-days count uses the same whole-number format as the rent
						' days further down.
						If ci3.Data.Rows(0).Field(Of Integer?)(TaxProperty.Fields.RESIDENTDAYS) IsNot Nothing Then
							Dim nb14 = New NonBreakingTextSection(_report.PageType)
							nb14.AddParagraph(CaptionHelper.GetScreenControlCaption(36663, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
							' n0 groups thousands and drops decimals, so 1234 renders as 1,234 in
							' en-US. This nb14 is scoped to its If block; a later block declares
							' its own nb14, a separate variable.
							nb14.AddParagraph(CStr(ci3.Data.Rows(0).Field(Of Integer?)(TaxProperty.Fields.RESIDENTDAYS).Value), True, Nothing, "{0:n0}", True, False)
							_report.AddSection(nb14)
						End If
						' The currency is shown by its code from the Currency table, not by its
						' ID.
						If ci3.Data.Rows(0).Field(Of Integer?)(TaxProperty.Fields.CURRENCYID) IsNot Nothing Then
							Dim nb2 = New NonBreakingTextSection(_report.PageType)
							nb2.AddParagraph(CaptionHelper.GetScreenControlCaption(36651, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
							Dim ci2 As CacheItem = RENNONOR.DataLayer.Currency.Get(ci3.Data.Rows(0).Field(Of Integer?)(TaxProperty.Fields.CURRENCYID), False, False, Nothing)
							If Not ci2.Success Then
								Throw New CacheItemException(ci2)
							End If
							If Not ci2.IsSingleRow Then
								Throw New CacheItemException(ci2, True)
							End If
							nb2.AddParagraph(ci2.Data.Rows(0).Field(Of String)(Currency.Fields.CURRENCYCODE), True, Nothing, Nothing, False, False)
							_report.AddSection(nb2)
						End If
						' The three yes/no answers that follow each make their own YNAnswer
						' lookup, one call per non-null answer.
						If ci3.Data.Rows(0).Field(Of Integer?)(TaxProperty.Fields.PROPERTYEXPENSEDOCYNANSWERID) IsNot Nothing Then
							Dim nb15 = New NonBreakingTextSection(_report.PageType)
							nb15.AddParagraph(CaptionHelper.GetScreenControlCaption(45646, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
							Dim ci15 As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, ci3.Data.Rows(0).Field(Of Integer?)(TaxProperty.Fields.PROPERTYEXPENSEDOCYNANSWERID), False, Nothing)
							If Not ci15.Success Then
								Throw New CacheItemException(ci15)
							End If
							If Not ci15.IsSingleRow Then
								Throw New CacheItemException(ci15, True)
							End If
							nb15.AddParagraph(ci15.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)
							_report.AddSection(nb15)
						End If
						If ci3.Data.Rows(0).Field(Of Integer?)(TaxProperty.Fields.PROPERTYIMPROVEMENTYNANSWERID) IsNot Nothing Then
							Dim nb16 = New NonBreakingTextSection(_report.PageType)
							nb16.AddParagraph(CaptionHelper.GetScreenControlCaption(41382, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
							Dim ci16 As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, ci3.Data.Rows(0).Field(Of Integer?)(TaxProperty.Fields.PROPERTYIMPROVEMENTYNANSWERID), False, Nothing)
							If Not ci16.Success Then
								Throw New CacheItemException(ci16)
							End If
							If Not ci16.IsSingleRow Then
								Throw New CacheItemException(ci16, True)
							End If
							nb16.AddParagraph(ci16.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)
							_report.AddSection(nb16)
						End If
						' A null answer ID skips both the lookup and the section, so no data-layer
						' call is made for unanswered questions.
						If ci3.Data.Rows(0).Field(Of Integer?)(TaxProperty.Fields.EVERRENTEDYNANSWERID) IsNot Nothing Then
							Dim nb9 = New NonBreakingTextSection(_report.PageType)
							nb9.AddParagraph(CaptionHelper.GetScreenControlCaption(36650, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
							Dim ci9 As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, ci3.Data.Rows(0).Field(Of Integer?)(TaxProperty.Fields.EVERRENTEDYNANSWERID), False, Nothing)
							If Not ci9.Success Then
								Throw New CacheItemException(ci9)
							End If
							If Not ci9.IsSingleRow Then
								Throw New CacheItemException(ci9, True)
							End If
							nb9.AddParagraph(ci9.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)
							_report.AddSection(nb9)
						End If
						' Dates use the dd MMM yyyy pattern: a two-digit day, an abbreviated month
						' name and a four-digit year.
						If ci3.Data.Rows(0).Field(Of DateTime?)(TaxProperty.Fields.PURCHASEDATE) IsNot Nothing Then
							Dim nb38 = New NonBreakingTextSection(_report.PageType)
							nb38.AddParagraph(CaptionHelper.GetScreenControlCaption(53301, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
							nb38.AddParagraph(CStr(ci3.Data.Rows(0).Field(Of DateTime?)(TaxProperty.Fields.PURCHASEDATE).Value), True, Nothing, "{0:dd MMM yyyy}", False, True)
							_report.AddSection(nb38)
						End If
						If ci3.Data.Rows(0).Field(Of Decimal?)(TaxProperty.Fields.PURCHASEPRICE) IsNot Nothing Then
							Dim nb37 = New NonBreakingTextSection(_report.PageType)
							nb37.AddParagraph(CaptionHelper.GetScreenControlCaption(36660, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
							' The ###,0.00 pattern always shows two decimals, groups thousands and
							' keeps at least one integer digit: 1234567.5 becomes 1,234,567.50 and
							' 0.5 becomes 0.50 in en-US.
							nb37.AddParagraph(CStr(ci3.Data.Rows(0).Field(Of Decimal?)(TaxProperty.Fields.PURCHASEPRICE).Value), True, Nothing, "{0:###,0.00}", True, False)
							_report.AddSection(nb37)
						End If
						' Same date pattern and flag pair as the purchase date.
						If ci3.Data.Rows(0).Field(Of DateTime?)(TaxProperty.Fields.CONVERTTORENTDATE) IsNot Nothing Then
							Dim nb36 = New NonBreakingTextSection(_report.PageType)
							nb36.AddParagraph(CaptionHelper.GetScreenControlCaption(36649, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
							nb36.AddParagraph(CStr(ci3.Data.Rows(0).Field(Of DateTime?)(TaxProperty.Fields.CONVERTTORENTDATE).Value), True, Nothing, "{0:dd MMM yyyy}", False, True)
							_report.AddSection(nb36)
						End If
						' Rent days use the n0 whole-number pattern like resident days.
						If ci3.Data.Rows(0).Field(Of Integer?)(TaxProperty.Fields.RENTDAYS) IsNot Nothing Then
							Dim nb10 = New NonBreakingTextSection(_report.PageType)
							nb10.AddParagraph(CaptionHelper.GetScreenControlCaption(36662, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
							nb10.AddParagraph(CStr(ci3.Data.Rows(0).Field(Of Integer?)(TaxProperty.Fields.RENTDAYS).Value), True, Nothing, "{0:n0}", True, False)
							_report.AddSection(nb10)
						End If
						' Rent and other income use the same money pattern as the purchase price.
						If ci3.Data.Rows(0).Field(Of Decimal?)(TaxProperty.Fields.RENTAMT) IsNot Nothing Then
							Dim nb11 = New NonBreakingTextSection(_report.PageType)
							nb11.AddParagraph(CaptionHelper.GetScreenControlCaption(36661, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
							nb11.AddParagraph(CStr(ci3.Data.Rows(0).Field(Of Decimal?)(TaxProperty.Fields.RENTAMT).Value), True, Nothing, "{0:###,0.00}", True, False)
							_report.AddSection(nb11)
						End If
						' Prior-year amounts follow the same null-skip rule and money pattern as
						' the current-year ones.
						If ci3.Data.Rows(0).Field(Of Decimal?)(TaxProperty.Fields.PRIORYEARRENTAMTUSD) IsNot Nothing Then
							Dim nb12 = New NonBreakingTextSection(_report.PageType)
							nb12.AddParagraph(CaptionHelper.GetScreenControlCaption(49999, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
							nb12.AddParagraph(CStr(ci3.Data.Rows(0).Field(Of Decimal?)(TaxProperty.Fields.PRIORYEARRENTAMTUSD).Value), True, Nothing, "{0:###,0.00}", True, False)
							_report.AddSection(nb12)
						End If
						If ci3.Data.Rows(0).Field(Of Decimal?)(TaxProperty.Fields.OTHERINCOMEAMT) IsNot Nothing Then
							Dim nb13 = New NonBreakingTextSection(_report.PageType)
							nb13.AddParagraph(CaptionHelper.GetScreenControlCaption(36655, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
							nb13.AddParagraph(CStr(ci3.Data.Rows(0).Field(Of Decimal?)(TaxProperty.Fields.OTHERINCOMEAMT).Value), True, Nothing, "{0:###,0.00}", True, False)
							_report.AddSection(nb13)
						End If
						' This second nb14 does not clash with the earlier one, because each is
						' declared inside its own If block.
						If ci3.Data.Rows(0).Field(Of Decimal?)(TaxProperty.Fields.PRIORYEAROTHERINCOMEAMTUSD) IsNot Nothing Then
							Dim nb14 = New NonBreakingTextSection(_report.PageType)
							nb14.AddParagraph(CaptionHelper.GetScreenControlCaption(49998, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
							nb14.AddParagraph(CStr(ci3.Data.Rows(0).Field(Of Decimal?)(TaxProperty.Fields.PRIORYEAROTHERINCOMEAMTUSD).Value), True, Nothing, "{0:###,0.00}", True, False)
							_report.AddSection(nb14)
						End If
						' Another yes/no field resolved through YNAnswer, with the same single-row
						' rule as the others.
						If ci3.Data.Rows(0).Field(Of Integer?)(TaxProperty.Fields.PROPERTYEXPENSEYNANSWERID) IsNot Nothing Then
							Dim nb17 = New NonBreakingTextSection(_report.PageType)
							nb17.AddParagraph(CaptionHelper.GetScreenControlCaption(46967, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
							Dim ci17 As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, ci3.Data.Rows(0).Field(Of Integer?)(TaxProperty.Fields.PROPERTYEXPENSEYNANSWERID), False, Nothing)
							If Not ci17.Success Then
								Throw New CacheItemException(ci17)
							End If
							If Not ci17.IsSingleRow Then
								Throw New CacheItemException(ci17, True)
							End If
							nb17.AddParagraph(ci17.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)
							_report.AddSection(nb17)
						End If
						' Current value and land value use the money pattern and are skipped when
						' null.
						If ci3.Data.Rows(0).Field(Of Decimal?)(TaxProperty.Fields.CURRENTVALUE) IsNot Nothing Then
							Dim nb18 = New NonBreakingTextSection(_report.PageType)
							nb18.AddParagraph(CaptionHelper.GetScreenControlCaption(36652, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
							nb18.AddParagraph(CStr(ci3.Data.Rows(0).Field(Of Decimal?)(TaxProperty.Fields.CURRENTVALUE).Value), True, Nothing, "{0:###,0.00}", True, False)
							_report.AddSection(nb18)
						End If
						If ci3.Data.Rows(0).Field(Of Decimal?)(TaxProperty.Fields.LANDVALUE) IsNot Nothing Then
							Dim nb19 = New NonBreakingTextSection(_report.PageType)
							nb19.AddParagraph(CaptionHelper.GetScreenControlCaption(36654, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
							nb19.AddParagraph(CStr(ci3.Data.Rows(0).Field(Of Decimal?)(TaxProperty.Fields.LANDVALUE).Value), True, Nothing, "{0:###,0.00}", True, False)
							_report.AddSection(nb19)
						End If
						' From here on the caption and the value are both printed in blue through
						' the third AddParagraph argument, which sets the exchange-rate and US
						' dollar fields apart from the rest.
						If ci3.Data.Rows(0).Field(Of String)(TaxProperty.Fields.EXCHANGERATETEXT) IsNot Nothing Then
							Dim nb39 = New NonBreakingTextSection(_report.PageType)
							nb39.AddParagraph(CaptionHelper.GetScreenControlCaption(47454, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Drawing.Color.Blue, Nothing, False, False)
							nb39.AddParagraph(ci3.Data.Rows(0).Field(Of String)(TaxProperty.Fields.EXCHANGERATETEXT), True, Drawing.Color.Blue, Nothing, False, False)
							_report.AddSection(nb39)
						End If

						' The US dollar amounts use the same money pattern as the
						' original-currency amounts, only coloured blue.
						If ci3.Data.Rows(0).Field(Of Decimal?)(TaxProperty.Fields.USDRENTAMT) IsNot Nothing Then
							Dim nb40 = New NonBreakingTextSection(_report.PageType)
							nb40.AddParagraph(CaptionHelper.GetScreenControlCaption(47455, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Drawing.Color.Blue, Nothing, False, False)
							nb40.AddParagraph(CStr(ci3.Data.Rows(0).Field(Of Decimal?)(TaxProperty.Fields.USDRENTAMT).Value), True, Drawing.Color.Blue, "{0:###,0.00}", True, False)
							_report.AddSection(nb40)
						End If
						If ci3.Data.Rows(0).Field(Of Decimal?)(TaxProperty.Fields.USDOTHERINCOMEAMT) IsNot Nothing Then
							Dim nb41 = New NonBreakingTextSection(_report.PageType)
							nb41.AddParagraph(CaptionHelper.GetScreenControlCaption(47456, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Drawing.Color.Blue, Nothing, False, False)
							nb41.AddParagraph(CStr(ci3.Data.Rows(0).Field(Of Decimal?)(TaxProperty.Fields.USDOTHERINCOMEAMT).Value), True, Drawing.Color.Blue, "{0:###,0.00}", True, False)
							_report.AddSection(nb41)
						End If
						' The composite text columns are printed as stored, in blue, with no
						' format string.
						If ci3.Data.Rows(0).Field(Of String)(TaxProperty.Fields.COMPOSITEPURCHASEEXCHANGERATEDATETEXT) IsNot Nothing Then
							Dim nb42 = New NonBreakingTextSection(_report.PageType)
							nb42.AddParagraph(CaptionHelper.GetScreenControlCaption(53354, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Drawing.Color.Blue, Nothing, False, False)
							nb42.AddParagraph(ci3.Data.Rows(0).Field(Of String)(TaxProperty.Fields.COMPOSITEPURCHASEEXCHANGERATEDATETEXT), True, Drawing.Color.Blue, Nothing, False, False)
							_report.AddSection(nb42)
						End If
						' US dollar purchase price; like every field, left out when null.
						If ci3.Data.Rows(0).Field(Of Decimal?)(TaxProperty.Fields.USDPURCHASEPRICE) IsNot Nothing Then
							Dim nb43 = New NonBreakingTextSection(_report.PageType)
							nb43.AddParagraph(CaptionHelper.GetScreenControlCaption(47457, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Drawing.Color.Blue, Nothing, False, False)
							nb43.AddParagraph(CStr(ci3.Data.Rows(0).Field(Of Decimal?)(TaxProperty.Fields.USDPURCHASEPRICE).Value), True, Drawing.Color.Blue, "{0:###,0.00}", True, False)
							_report.AddSection(nb43)
						End If
						' Same blue text treatment as the purchase-date composite above.
						If ci3.Data.Rows(0).Field(Of String)(TaxProperty.Fields.COMPOSITECONVERTTORENTEXCHANGERATEDATETEXT) IsNot Nothing Then
							Dim nb44 = New NonBreakingTextSection(_report.PageType)
							nb44.AddParagraph(CaptionHelper.GetScreenControlCaption(53353, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Drawing.Color.Blue, Nothing, False, False)
							nb44.AddParagraph(ci3.Data.Rows(0).Field(Of String)(TaxProperty.Fields.COMPOSITECONVERTTORENTEXCHANGERATEDATETEXT), True, Drawing.Color.Blue, Nothing, False, False)
							_report.AddSection(nb44)
						End If
						' US dollar current value and land value close the blue group.
						If ci3.Data.Rows(0).Field(Of Decimal?)(TaxProperty.Fields.USDCURRENTVALUE) IsNot Nothing Then
							Dim nb45 = New NonBreakingTextSection(_report.PageType)
							nb45.AddParagraph(CaptionHelper.GetScreenControlCaption(47458, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Drawing.Color.Blue, Nothing, False, False)
							nb45.AddParagraph(CStr(ci3.Data.Rows(0).Field(Of Decimal?)(TaxProperty.Fields.USDCURRENTVALUE).Value), True, Drawing.Color.Blue, "{0:###,0.00}", True, False)
							_report.AddSection(nb45)
						End If
						If ci3.Data.Rows(0).Field(Of Decimal?)(TaxProperty.Fields.USDLANDVALUE) IsNot Nothing Then
							Dim nb46 = New NonBreakingTextSection(_report.PageType)
							nb46.AddParagraph(CaptionHelper.GetScreenControlCaption(47460, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Drawing.Color.Blue, Nothing, False, False)
							nb46.AddParagraph(CStr(ci3.Data.Rows(0).Field(Of Decimal?)(TaxProperty.Fields.USDLANDVALUE).Value), True, Drawing.Color.Blue, "{0:###,0.00}", True, False)
							_report.AddSection(nb46)
						End If
						' The exchange-rate note is added after every rendered property, whether
						' or not any blue field was present.
						_report.AddTextSection("US$ conversions are made at the IRS standard exchange rate. Spot rates (e.g. for capital gains) will be reviewed as we process your tax return.", color:=Drawing.Color.Blue)
						' Adds a vertical spacer between the note and whatever comes next.
						_report.AddVerticalSpacerSection(1, Nothing, False)

						' The separator is decided from the list row passed to
						' GeneralHelpers.IsNotLast, not from the blocks already rendered, so a
						' line follows a block only when that call returns True.
						If GeneralHelpers.IsNotLast(row) Then
							_report.AddVerticalLineSection()
						End If

					End If
				Next

			End If

		End Sub

#End Region

#End Region
	End Class
End Namespace
