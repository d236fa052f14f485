' Adds three section builders to the partial Report class. Each one queries the data layer for the
' current `_taxReturnID` and throws `CacheItemException` when a lookup fails. It then adds
' sections to `_report` only when the query returns rows. The gift routine walks the gift list and
' loads each gift by id. It emits one bordered `NonBreakingTextSection` per populated field, with
' a caption from `CaptionHelper` and the value beside it, and resolves key columns to display
' names through further lookups. The routines read class fields such as `_report`, `_clientID`,
' `_taxYear` and `_workflowTypeID`, and the order in which they run decides the order of their
' sections in the report.
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports TELRAREL.Common.Helpers

Namespace Reports.DataSubmission.Template
	Partial Public Class Report
		Implements RalnoRo.Reporting.Interfaces.IReport

#Region "Private Variables"

#End Region

#Region "Group Sections"

		Private Sub TaxReturn_GiftToPersonGrid()

			' The gift output depends on the question screen lookup, with 29 passed as its third
			' argument for this return. A failed lookup stops the report with `CacheItemException`
			' instead of leaving the section out.
			Dim txScreenVar = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 29, Nothing)
			If Not txScreenVar.Success Then
				Throw New Structures.CacheItemException(txScreenVar, Nothing, Nothing)
			End If

			' An empty screen result prints nothing about gifts, not even the heading.
			If Not txScreenVar.IsEmpty Then

				' The simple list only supplies gift ids; every value shown comes from the
				' per-gift `TaxGift` lookup below.
				Dim dtGifts = RENNONOR.DataLayer.TaxGift_ToPersonSimpleList.Get(_taxReturnID)
				If Not dtGifts.Success Then
					Throw New Structures.CacheItemException(dtGifts, Nothing, Nothing)
				End If

				' The heading is added once, before the loop, so it still appears when the list
				' has no rows or no row has an id.
				_report.AddTextSection("Gifts to a Person - Details", alignment:=RalnoRo.Reporting.Constants.AlignmentH.Left, border:=RalnoRo.Reporting.Constants.AbstractBorderType.Rectangle, bold:=True, fontSize:=10, color:=System.Drawing.Color.Black, background:=System.Drawing.Color.LightGray, spacingType:=RalnoRo.Reporting.Constants.SpacerType.Small)

				For Each drGifts As DataRow In dtGifts.Data.Rows

					' `Field(Of Integer?)` turns a DBNull cell into `Nothing`. A row without an id
					' is therefore skipped whole, including its notice, spacer and separator.
					Dim TaxGiftID = drGifts.Field(Of Integer?)(DAL.Silos.TaxGift_ToPersonSimpleList.Fields.TAXGIFTID)

					If TaxGiftID.HasValue Then

						Dim dtGift = RENNONOR.DataLayer.TaxGift.Get(TaxGiftID)
						If Not dtGift.Success Then
							Throw New Structures.CacheItemException(dtGift, Nothing, Nothing)
						End If
						' Every later read uses `Rows(0)`, so the lookup must report a single row.
						' Otherwise the exception is built with `True` as its second argument
						' instead of `Nothing`.
						If Not dtGift.IsSingleRow Then
							Throw New Structures.CacheItemException(dtGift, True, Nothing)
						End If

						' Each optional field below follows one pattern: test for a value, build a
						' bordered section, and add the caption fetched by control id. Then add
						' the value as a second paragraph with `True`, and append the section with
						' a small spacer. A missing field produces no box, so the number of boxes
						' varies from gift to gift.
						Dim TSJTypeID = dtGift.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxGift.Fields.TSJTYPEID)

						If TSJTypeID.HasValue Then
							Dim billto1 = New NonBreakingTextSection(_report.PageType, RalnoRo.Reporting.Constants.AlignmentH.Left, RalnoRo.Reporting.Constants.AbstractBorderType.Rectangle)

							billto1.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(47073, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))

							' The type is stored as a key, and its printed name comes from a
							' `TSJType` lookup, which must also yield exactly one row.
							Dim dtTSJType = RENNONOR.DataLayer.TSJType.Get(dtGift.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxGift.Fields.TSJTYPEID))
							If Not dtTSJType.Success Then
								Throw New Structures.CacheItemException(dtTSJType, Nothing, Nothing)
							End If
							If Not dtTSJType.IsSingleRow Then
								Throw New Structures.CacheItemException(dtTSJType, True, Nothing)
							End If

							billto1.AddParagraph(dtTSJType.Data.Rows(0).Field(Of String)(DAL.Silos.TSJType.Fields.TSJTYPENAME), True)

							_report.AddSection(billto1, RalnoRo.Reporting.Constants.SpacerType.Small)
						End If

						' Currency is also a key and is printed as the `CURRENCYCODE` of its
						' single `Currency` row.
						If dtGift.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxGift.Fields.CURRENCYID).HasValue Then
							Dim billto1 = New NonBreakingTextSection(_report.PageType, RalnoRo.Reporting.Constants.AlignmentH.Left, RalnoRo.Reporting.Constants.AbstractBorderType.Rectangle)

							billto1.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(47060, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))

							Dim dtCurrency = RENNONOR.DataLayer.Currency.Get(dtGift.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxGift.Fields.CURRENCYID))
							If Not dtCurrency.Success Then
								Throw New Structures.CacheItemException(dtCurrency, Nothing, Nothing)
							End If
							If Not dtCurrency.IsSingleRow Then
								Throw New Structures.CacheItemException(dtCurrency, True, Nothing)
							End If

							billto1.AddParagraph(dtCurrency.Data.Rows(0).Field(Of String)(DAL.Silos.Currency.Fields.CURRENCYCODE), True)
							_report.AddSection(billto1, RalnoRo.Reporting.Constants.SpacerType.Small)
						End If

						If dtGift.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxGift.Fields.GIFTAMT).HasValue Then

							Dim billto21 = New NonBreakingTextSection(_report.PageType, RalnoRo.Reporting.Constants.AlignmentH.Left, RalnoRo.Reporting.Constants.AbstractBorderType.Rectangle)

							billto21.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(47062, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))   ' Gift amount
							' `HasValue` was tested above, so `.Value` is reached only when an
							' amount exists. The decimal is turned into text with `CStr` and
							' passed with the pattern `{0:###,0.00}` and the flags `True`,
							' `False`.
							billto21.AddParagraph(CStr(dtGift.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxGift.Fields.GIFTAMT).Value), True, Nothing, "{0:###,0.00}", True, False)

							_report.AddSection(billto21, RalnoRo.Reporting.Constants.SpacerType.Small)
						End If

						If dtGift.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxGift.Fields.GIFTDATE).HasValue Then

							Dim billto22 = New NonBreakingTextSection(_report.PageType, RalnoRo.Reporting.Constants.AlignmentH.Left, RalnoRo.Reporting.Constants.AbstractBorderType.Rectangle)

							billto22.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(47063, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
							' The date follows the amount's pattern but with the pattern `{0:dd
							' MMM yyyy}` and the last two flags reversed (`False`, `True`).
							billto22.AddParagraph(CStr(dtGift.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxGift.Fields.GIFTDATE).Value), True, Nothing, "{0:dd MMM yyyy}", False, True)

							_report.AddSection(billto22, RalnoRo.Reporting.Constants.SpacerType.Small)

						End If

						' `Field(Of String)` returns `Nothing` for DBNull, so text fields are
						' tested with `IsNot Nothing` rather than `HasValue`.
						If dtGift.Data.Rows(0).Field(Of String)(DAL.Silos.TaxGift.Fields.GIFTDESC) IsNot Nothing Then

							Dim billto23 = New NonBreakingTextSection(_report.PageType, RalnoRo.Reporting.Constants.AlignmentH.Left, RalnoRo.Reporting.Constants.AbstractBorderType.Rectangle)

							billto23.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(47064, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
							billto23.AddParagraph(dtGift.Data.Rows(0).Field(Of String)(DAL.Silos.TaxGift.Fields.GIFTDESC), True)

							_report.AddSection(billto23, RalnoRo.Reporting.Constants.SpacerType.Small)

						End If

						If dtGift.Data.Rows(0).Field(Of String)(DAL.Silos.TaxGift.Fields.GIFTTOFROMTEXT) IsNot Nothing Then

							Dim billto24 = New NonBreakingTextSection(_report.PageType, RalnoRo.Reporting.Constants.AlignmentH.Left, RalnoRo.Reporting.Constants.AbstractBorderType.Rectangle)

							billto24.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(47066, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
							billto24.AddParagraph(dtGift.Data.Rows(0).Field(Of String)(DAL.Silos.TaxGift.Fields.GIFTTOFROMTEXT), True)

							_report.AddSection(billto24, RalnoRo.Reporting.Constants.SpacerType.Small)

						End If

						' The relationship key is resolved to a name through `TaxRelationship`.
						' The free-text `OTHERRELATIONSHIPTEXT` has its own box below, so a gift
						' can show both.
						If dtGift.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxGift.Fields.TAXRELATIONSHIPID).HasValue Then
							Dim billto3 = New NonBreakingTextSection(_report.PageType, RalnoRo.Reporting.Constants.AlignmentH.Left, RalnoRo.Reporting.Constants.AbstractBorderType.Rectangle)

							billto3.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(47070, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))

							Dim dtTSR = RENNONOR.DataLayer.TaxRelationship.Get(dtGift.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxGift.Fields.TAXRELATIONSHIPID))
							If Not dtTSR.Success Then
								Throw New Structures.CacheItemException(dtTSR, Nothing, Nothing)
							End If
							If Not dtTSR.IsSingleRow Then
								Throw New Structures.CacheItemException(dtTSR, True, Nothing)
							End If

							billto3.AddParagraph(dtTSR.Data.Rows(0).Field(Of String)(DAL.Silos.TaxRelationship.Fields.TAXRELATIONSHIPNAME), True)

							_report.AddSection(billto3, RalnoRo.Reporting.Constants.SpacerType.Small)

						End If

						' This box is independent of the relationship key: it appears whenever the
						' text column is not DBNull.
						If dtGift.Data.Rows(0).Field(Of String)(DAL.Silos.TaxGift.Fields.OTHERRELATIONSHIPTEXT) IsNot Nothing Then

							Dim billto3 = New NonBreakingTextSection(_report.PageType, RalnoRo.Reporting.Constants.AlignmentH.Left, RalnoRo.Reporting.Constants.AbstractBorderType.Rectangle)

							billto3.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(47068, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
							billto3.AddParagraph(dtGift.Data.Rows(0).Field(Of String)(DAL.Silos.TaxGift.Fields.OTHERRELATIONSHIPTEXT), True)

							_report.AddSection(billto3, RalnoRo.Reporting.Constants.SpacerType.Small)

						End If

						If dtGift.Data.Rows(0).Field(Of String)(DAL.Silos.TaxGift.Fields.GIFTREASONTEXT) IsNot Nothing Then

							Dim billto24 = New NonBreakingTextSection(_report.PageType, RalnoRo.Reporting.Constants.AlignmentH.Left, RalnoRo.Reporting.Constants.AbstractBorderType.Rectangle)

							billto24.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(47065, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
							billto24.AddParagraph(dtGift.Data.Rows(0).Field(Of String)(DAL.Silos.TaxGift.Fields.GIFTREASONTEXT), True)

							_report.AddSection(billto24, RalnoRo.Reporting.Constants.SpacerType.Small)

						End If

						' The exchange-rate text and the USD amount are printed in blue, in both
						' caption and value, matching the blue notice that follows them.
						If dtGift.Data.Rows(0).Field(Of String)(DAL.Silos.TaxGift.Fields.COMPOSITEEXCHANGERATEDATETEXT) IsNot Nothing Then

							Dim billto24 = New NonBreakingTextSection(_report.PageType, RalnoRo.Reporting.Constants.AlignmentH.Left, RalnoRo.Reporting.Constants.AbstractBorderType.Rectangle)

							billto24.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(47437, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), color:=System.Drawing.Color.Blue)
							billto24.AddParagraph(dtGift.Data.Rows(0).Field(Of String)(DAL.Silos.TaxGift.Fields.COMPOSITEEXCHANGERATEDATETEXT), True, color:=System.Drawing.Color.Blue)

							_report.AddSection(billto24, RalnoRo.Reporting.Constants.SpacerType.Small)

						End If

						' `USDGIFTAMT` is read apart from `GIFTAMT`, so a gift with both values
						' gets two amount boxes, first the plain one and then this blue one.
						If dtGift.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxGift.Fields.USDGIFTAMT).HasValue Then

							Dim billto21BLUE = New NonBreakingTextSection(_report.PageType, RalnoRo.Reporting.Constants.AlignmentH.Left, RalnoRo.Reporting.Constants.AbstractBorderType.Rectangle)

							billto21BLUE.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(47438, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), color:=System.Drawing.Color.Blue)
							' Unlike the plain amount box, the third argument here carries
							' `Color.Blue` where that call passed `Nothing`.
							billto21BLUE.AddParagraph(CStr(dtGift.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxGift.Fields.USDGIFTAMT).Value), True, System.Drawing.Color.Blue, "{0:###,0.00}", True, False)

							_report.AddSection(billto21BLUE, RalnoRo.Reporting.Constants.SpacerType.Small)

						End If


						' The notice is added for every gift that has an id, whether or not any
						' USD field was present.
						_report.AddTextSection(caption:="US$ conversions are made at the IRS standard exchange rate. Spot rates (e.g. for capital gains) will be reviewed as we process your tax return.", alignment:=RalnoRo.Reporting.Constants.AlignmentH.Left, border:=RalnoRo.Reporting.Constants.AbstractBorderType.Rectangle, color:=System.Drawing.Color.Blue, spacingType:=RalnoRo.Reporting.Constants.SpacerType.Small)

						' The vertical spacer is always added after a gift's boxes. For three gift
						' rows with ids, a separator line follows the first and second only when
						' `IsNotLast` reports true for those rows.
						_report.AddVerticalSpacerSection()

						If GeneralHelpers.IsNotLast(drGifts) Then
							_report.AddVerticalLineSection()
						End If

					End If

				Next drGifts

			End If

		End Sub


		''' <summary>
		''' Adds only a centred heading, with no detail rows, when the question set lookup, with 8
		''' as its fifth argument, returns rows for this return.
		''' </summary>
		Private Sub FBARand8938GroupSection()

			Dim dt = RENNONOR.DataLayer.TaxReturn_QuestionSet.Get(Nothing, _taxReturnID, False, True, 8, Nothing)
			If Not dt.Success Then
				Throw New Structures.CacheItemException(dt, Nothing, Nothing)
			End If
			If Not dt.IsEmpty Then
				' All arguments are positional here, unlike the named-argument calls elsewhere in
				' this class, so changing the order changes which option each value sets.
				_report.AddTextSection("FBAR and 8938", 1000, RalnoRo.Reporting.Constants.AlignmentH.Center, RalnoRo.Reporting.Constants.AbstractBorderType.Rectangle, True, False, 30, Nothing, Nothing, False, True, True, 0, Nothing, RalnoRo.Reporting.Constants.SpacerType.Small)
			End If
		End Sub


		''' <summary>
		''' Adds a bookmark and a heading when the question set lookup returns rows. It differs from
		''' the FBAR lookup by passing 61 as the first argument and `Nothing` as the fifth.
		''' </summary>
		Private Sub ForeignBankAccountsSection()

			Dim dt = RENNONOR.DataLayer.TaxReturn_QuestionSet.Get(61, _taxReturnID, False, True, Nothing, Nothing)
			If Not dt.Success Then
				Throw New Structures.CacheItemException(dt, Nothing, Nothing)
			End If
			If Not dt.IsEmpty Then
				' The bookmark is added just before the heading, with the same caption text, so
				' both are emitted together or not at all.
				_report.AddBookmarkSection("Foreign Bank Accounts")
				_report.AddTextSection("Foreign Bank Accounts", border:=RalnoRo.Reporting.Constants.AbstractBorderType.Rectangle, bold:=True, spacingType:=RalnoRo.Reporting.Constants.SpacerType.Small, fontSize:=13, color:=System.Drawing.Color.Black, background:=System.Drawing.Color.DarkGray)
			End If
		End Sub

#End Region


	End Class
End Namespace
