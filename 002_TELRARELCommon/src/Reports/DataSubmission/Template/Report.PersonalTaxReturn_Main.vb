' Builds the "Rental Expense Details" part of a tax return report from cached data-layer results,
' adding one tabular section per distinct property. A question-screen lookup decides whether
' anything is printed. If it is, the full expense list is grouped by property. For each expense
' row the method fetches the expense record and its currency and writes one table row. It also
' accumulates three running totals and writes them as a shaded footer row. Every failed or
' non-single-row cache result raises CacheItemException, so a bad lookup stops the whole report
' section.
Imports System.Drawing
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace Reports.DataSubmission.Template
	Partial Public Class Report
		Implements RalnoRo.Reporting.Interfaces.IReport

		''' <summary>
		''' Relies on _taxReturnID, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes,
		''' _workflowTypeID and _report already being set on the instance.
		''' </summary>
		Private Sub TaxReturn_PropertyExpenseGrid()

			Dim res As DAL.Framework.CacheItem = _
			RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get( _
					Nothing, _
					_taxReturnID, _
					72)
			If Not res.Success Then Throw New CacheItemException(res)

			' An empty question-screen result skips the section entirely, including the closing
			' exchange-rate note.
			If Not res.IsEmpty Then

				Dim resTPE As DAL.Framework.CacheItem = _
				 RENNONOR.DataLayer.TaxPropertyExpense_FullList.Get(, _taxReturnID)
				If Not resTPE.Success Then Throw New CacheItemException(resTPE)

				_report.AddTextSection("Rental Expense Details")

				' Each distinct property ID, including Nothing if present, gets its own
				' FlowTextSection.
				For Each Distinct_PropertyID As Integer? In GeneralHelpers.DistinctValues(Of Integer?)(resTPE.Data, DAL.Silos.TaxPropertyExpense_FullList.Fields.TAXPROPERTYID)

					Dim PropExpAmt, PYEAUSD, EAU As Decimal?

					' Totals start at zero rather than Nothing, so adding a nulled amount later
					' cannot turn the sum into Nothing.
					PropExpAmt = New Decimal?(CDec(0))
					PYEAUSD = New Decimal?(CDec(0))
					EAU = New Decimal?(CDec(0))

					Dim dt As DataTable = GeneralHelpers.Filter( _
					 resTPE.Data, DAL.Silos.TaxPropertyExpense_FullList.Fields.TAXPROPERTYID, Distinct_PropertyID)
					'Assign column widths
					Dim tps As New RalnoRo.Reporting.Sections.FlowTextSection(_report.PageType, 6)
					'Property
					Dim colWidth As Integer = _report.PageType.Width / 8

					For Each dr As DataRow In dt.Rows

						' List rows with no expense ID are skipped and produce no table row.
						If dr.Field(Of Integer?)(DAL.Silos.TaxPropertyExpense_FullList.Fields.TAXPROPERTYEXPENSEID) Is Nothing Then
							Continue For
						End If

						Dim res_TPE As DAL.Framework.CacheItem = RENNONOR.DataLayer.TaxPropertyExpense.Get(dr.Field(Of Integer?)(DAL.Silos.TaxPropertyExpense_FullList.Fields.TAXPROPERTYEXPENSEID))
						If Not res_TPE.Success Then Throw New CacheItemException(res_TPE)

						' The expense lookup must return exactly one row, because every cell below
						' reads Rows(0).
						If Not res_TPE.IsSingleRow Then Throw New CacheItemException(res_TPE, True)

						' The shaded caption header is written only when the helper reports this
						' row as first in the filtered table.
						If GeneralHelpers.IsFirst(dr) = True Then
							tps.AddItem(CaptionHelper.GetScreenControlCaption(47201, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), 1, , , colWidth, , , , True, , Color.Black, Color.DarkGray)
							tps.AddItem(CaptionHelper.GetScreenControlCaption(47202, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), 1, , , colWidth, , , , True, , Color.Black, Color.DarkGray)
							tps.AddItem(CaptionHelper.GetScreenControlCaption(45745, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), 1, , , colWidth, , , , True, , Color.Black, Color.DarkGray)
							tps.AddItem(CaptionHelper.GetScreenControlCaption(45742, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), 1, , , colWidth, , , , True, , Color.Black, Color.DarkGray)
							tps.AddItem(CaptionHelper.GetScreenControlCaption(45743, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), 1, , , colWidth, , , , True, , Color.Black, Color.DarkGray)
							tps.AddItem(CaptionHelper.GetScreenControlCaption(50003, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), 1, , , colWidth, , , , True, , Color.Black, Color.DarkGray)
							tps.AddItem(CaptionHelper.GetScreenControlCaption(47472, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), 1, , , colWidth, , , , True, , Color.Black, Color.DarkGray)
							tps.AddItem(CaptionHelper.GetScreenControlCaption(47473, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), 1, , , , , , , True, , Color.Black, Color.DarkGray)
						End If

						' Cell order must match the eight header captions: address, expense type,
						' other text, currency, amount, prior-year USD amount, exchange rate, USD
						' amount.
						tps.AddItem(res_TPE.Data.Rows(0).Field(Of String)(DAL.Silos.TaxPropertyExpense.Fields.PROPERTYSHORTADDRESS), 1, , , colWidth)
						tps.AddItem(res_TPE.Data.Rows(0).Field(Of String)(DAL.Silos.TaxPropertyExpense.Fields.EXPENSETYPENAME), 1, , , colWidth)
						tps.AddItem(res_TPE.Data.Rows(0).Field(Of String)(DAL.Silos.TaxPropertyExpense.Fields.OTHEREXPENSETEXT), 1, , , colWidth)

						' Currency code
						Dim res_Currency As DAL.Framework.CacheItem = _
						RENNONOR.DataLayer.Currency.Get(res_TPE.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxPropertyExpense.Fields.CURRENCYID), False, False)
						' The currency lookup must also yield a single row before its code is
						' written.
						If Not res_Currency.Success Then Throw New CacheItemException(res_Currency)
						If Not res_Currency.IsSingleRow Then Throw New CacheItemException(res_Currency, True)
						tps.AddItem(res_Currency.Data.Rows(0).Field(Of String)(DAL.Silos.Currency.Fields.CURRENCYCODE), 1, , , colWidth)

						tps.AddDecimalItem(res_TPE.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxPropertyExpense.Fields.EXPENSEAMT), "{0:###,0.00}", , colWidth)
						tps.AddDecimalItem(res_TPE.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxPropertyExpense.Fields.PRIORYEAREXPENSEAMTUSD), "{0:###,0.00}", , colWidth)
						tps.AddItem(res_TPE.Data.Rows(0).Field(Of String)(DAL.Silos.TaxPropertyExpense.Fields.EXCHANGERATETEXT), 1, , , colWidth, , , , , , Color.Blue)
						tps.AddDecimalItem(res_TPE.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxPropertyExpense.Fields.USDEXPENSEAMT), "{0:###,0.00}", , , , , , , , Color.Blue)

						' Null amounts count as zero; for amounts 100, Nothing and 50, PropExpAmt
						' ends at 150.
						PropExpAmt = PropExpAmt + res_TPE.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxPropertyExpense.Fields.EXPENSEAMT).GetValueOrDefault()
						PYEAUSD = PYEAUSD + res_TPE.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxPropertyExpense.Fields.PRIORYEAREXPENSEAMTUSD).GetValueOrDefault()
						EAU = EAU + res_TPE.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxPropertyExpense.Fields.USDEXPENSEAMT).GetValueOrDefault()

						' The footer is written only when the helper reports this row as last, so
						' totals cover every row processed before it.
						If GeneralHelpers.IsLast(dr) = True Then
							' Four shaded blank cells sit under the address, type, other-text and
							' currency columns, keeping the totals aligned under their amount
							' columns.
							tps.AddItem("", 1, , , colWidth, , , , True, , Color.Black, Color.DarkGray)
							tps.AddItem("", 1, , , colWidth, , , , True, , Color.Black, Color.DarkGray)
							tps.AddItem("", 1, , , colWidth, , , , True, , Color.Black, Color.DarkGray)
							tps.AddItem("", 1, , , colWidth, , , , True, , Color.Black, Color.DarkGray)

							tps.AddDecimalItem(PropExpAmt, "{0:###,0.00}", , colWidth, , , , True, , Color.Black, Color.DarkGray)
							tps.AddDecimalItem(PYEAUSD, "{0:###,0.00}", , colWidth, , , , True, , Color.Black, Color.DarkGray)
							' A shaded blank cell under the exchange-rate column, so the USD total
							' lands in the last column.
							tps.AddItem("", 1, , , colWidth, , , , True, , Color.Black, Color.DarkGray)
							tps.AddDecimalItem(EAU, "{0:###,0.00}", , , , , , True, , Color.Black, Color.DarkGray)
						End If

					Next

					' The section is added to the report once, after all of the property's rows,
					' header and footer are placed.
					_report.AddSection(tps)

				Next

				' Printed once after all property tables and only when the section is shown.
				_report.AddTextSection("US$ conversions are made at the IRS standard exchange rate. Spot rates (e.g. for capital gains) will be reviewed as we process your tax return.", , , , False, , Nothing, Color.Blue, Nothing)

			End If

		End Sub

	End Class
End Namespace
