' Builds the non-US self-employment expense part of the data-submission report, but only when the
' question-screen lookup for this return finds data. It loads the return's expense list, groups it
' by self-employment ID, and gives each group its own eight-column grid section. Each grid has a
' caption header row, one row per expense, and a shaded totals row. Every data row is enriched by
' two more lookups: the full expense record and its currency. Any failed lookup aborts the whole
' report by throwing a CacheItemException, and a blue footnote closes the block.
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Models
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Interfaces
Imports TELRAREL.Common.Constants.GeneralEnum
Imports TELRAREL.Common.Helpers

Namespace Reports.DataSubmission.Template

    Partial Public Class Report
        Implements IReport

        ''' <summary>
        ''' Writes into the shared _report, using the return, client, year and workflow fields as
        ''' lookup keys and caption context. It adds a heading, then the grids in the order
        ''' DistinctValues returns the IDs, then the footnote. If the question-screen result is
        ''' empty it adds nothing at all, not even the heading.
        ''' </summary>
        Private Sub TaxReturn_NonUSSelfEmploymentExpenseGrid()

            ' The emptiness of this result is the only gate for the whole block. A failed fetch
            ' throws rather than skipping the block, so a data-layer error stops report generation
            ' instead of silently dropping the grid.
            Dim result = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 87, Nothing)
            If result.Success = False Then Throw New Structures.CacheItemException(result, False, False)

            If result.IsEmpty = False Then

                ' The expense list for the return may repeat a self-employment ID across several
                ' rows. It is the only source of both the grouping key and the expense IDs used
                ' below.
                Dim detail = RENNONOR.DataLayer.TaxSelfEmploymentExpense_NonUSSimpleList.Get(_taxReturnID, Nothing, Nothing)
                If detail.Success = False Then Throw New Structures.CacheItemException(detail, False, False)

                _report.AddTextSection("Non-US Self-Employment Expense Details", Nothing, AlignmentH.Left, AbstractBorderType.Thin, True, False, 10, System.Drawing.Color.Black, System.Drawing.Color.LightGray, False, False, False, 0, Nothing, SpacerType.Medium)

                ' These starting values are overwritten at the top of every group. Their job is to
                ' keep each total non-null: adding a Decimal to a Nothing Decimal? would stay
                ' Nothing, but starting from 0 keeps the sums numeric.
                Dim cumulativeMonetary_TaxLiabilityAmountLocalCurrency As Decimal? = 0
                Dim cumulativeMonetary_TaxLiabilityPaidUSD As Decimal? = 0
                Dim cumulativeMonetary_TaxLiabilityPaidLocalCurrency As Decimal? = 0

                ' Runs once per distinct self-employment ID, and each pass yields one separate
                ' grid. The totals are reset here, so a totals row sums only its own group's
                ' expenses and never carries amounts from an earlier business.
                For Each taxSelfEmploymentID In detail.Data.DistinctValues(Of Integer?)(DAL.Silos.TaxSelfEmploymentExpense_NonUSSimpleList.Fields.TAXSELFEMPLOYMENTID)
                    'Aggregate
                    cumulativeMonetary_TaxLiabilityAmountLocalCurrency = 0
                    cumulativeMonetary_TaxLiabilityPaidUSD = 0
                    cumulativeMonetary_TaxLiabilityPaidLocalCurrency = 0

                    ' Narrows the expense list to the current group. The header and totals rows
                    ' below are placed by testing each row's position within this filtered set.
                    Dim rowsFiltered = detail.Data.Filter(DAL.Silos.TaxSelfEmploymentExpense_NonUSSimpleList.Fields.TAXSELFEMPLOYMENTID, taxSelfEmploymentID)

                    ' Built fresh for each group, filled row by row, and added to the report only
                    ' after the loop over its rows ends. A group whose rows all lack an expense ID
                    ' still gets an empty section added.
                    Dim section As New FlowTextSection(_report.PageType, 6, Nothing, 0, False)
                    ' Splits the page width evenly across eight columns. For example, a width of
                    ' 600 gives 75. CInt rounds to the nearest value and sends halves to even, so
                    ' 612 / 8 = 76.5 becomes 76.
                    Dim gridColumnWidth As Integer = CInt(_report.PageType.Width / 8)

                    For Each dr As DataRow In rowsFiltered.Rows

                        ' Rows without an expense ID are skipped entirely. Because the header and
                        ' totals checks sit inside this test, a first or last row with no ID also
                        ' suppresses the caption row or the totals row.
                        If Not dr.Field(Of Integer?)(DAL.Silos.TaxSelfEmploymentExpense_NonUSSimpleList.Fields.TAXSELFEMPLOYMENTEXPENSEID) Is Nothing Then

                            ' Fetches the full expense record for one row. It must come back as
                            ' exactly one row. A missing or duplicated record throws, with the
                            ' second flag set to True, which differs from the plain failure case
                            ' above.
                            Dim infoTile = RENNONOR.DataLayer.TaxSelfEmploymentExpense.Get(dr.Field(Of Integer?)(DAL.Silos.TaxSelfEmploymentExpense_NonUSSimpleList.Fields.TAXSELFEMPLOYMENTEXPENSEID), Nothing)
                            If infoTile.Success = False Then Throw New Structures.CacheItemException(infoTile, False, False)
                            If infoTile.IsSingleRow = False Then Throw New Structures.CacheItemException(infoTile, True, False)

                            ' The header row is emitted once per grid, just before the first
                            ' expense row. It holds eight captions resolved against the client,
                            ' return type, year, spouse flag and workflow, in the same order as
                            ' the data cells added below.
                            If Helpers.IsFirst(dr) Then

                                section.AddItem(
                                Helpers.CaptionHelper.GetScreenControlCaption(46774, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing),
                                1, Nothing, Nothing, gridColumnWidth, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing, System.Drawing.Color.Black, System.Drawing.Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                                section.AddItem(
                                Helpers.CaptionHelper.GetScreenControlCaption(46773, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing),
                                1, Nothing, Nothing, gridColumnWidth, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing, System.Drawing.Color.Black, System.Drawing.Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                                section.AddItem(
                                Helpers.CaptionHelper.GetScreenControlCaption(37481, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing),
                                1, Nothing, Nothing, gridColumnWidth, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing, System.Drawing.Color.Black, System.Drawing.Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                                section.AddItem(
                                Helpers.CaptionHelper.GetScreenControlCaption(49941, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing),
                                1, Nothing, Nothing, gridColumnWidth, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing, System.Drawing.Color.Black, System.Drawing.Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                                section.AddItem(
                                Helpers.CaptionHelper.GetScreenControlCaption(37344, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing),
                                1, Nothing, Nothing, gridColumnWidth, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing, System.Drawing.Color.Black, System.Drawing.Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                                section.AddItem(
                                Helpers.CaptionHelper.GetScreenControlCaption(49994, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing),
                                1, Nothing, Nothing, gridColumnWidth, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing, System.Drawing.Color.Black, System.Drawing.Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                                section.AddItem(
                                Helpers.CaptionHelper.GetScreenControlCaption(47479, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing),
                                1, Nothing, Nothing, gridColumnWidth, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing, System.Drawing.Color.Black, System.Drawing.Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                                ' Unlike the seven captions before it, the eighth caption passes
                                ' Nothing instead of gridColumnWidth. The eighth cell of each data
                                ' row and the eighth cell of the totals row do the same.
                                section.AddItem(
                                Helpers.CaptionHelper.GetScreenControlCaption(47480, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing),
                                1, Nothing, Nothing, Nothing, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing, System.Drawing.Color.Black, System.Drawing.Color.DarkGray, 0, False, False, False, False, False, False, False, False)

                            End If

                            ' The first three data cells are plain text from the expense record. A
                            ' null string here is passed straight to AddItem.
                            section.AddItem(
                                infoTile.Data.Rows(0).Field(Of String)(DAL.Silos.TaxSelfEmploymentExpense.Fields.BUSINESSNAME),
                                1, Nothing, Nothing, gridColumnWidth, AlignmentH.Left, Nothing, AlignmentV.Middle, False, Nothing, Nothing, Nothing, 0, False, False, False, False, False, False, False, False)

                            section.AddItem(
                                infoTile.Data.Rows(0).Field(Of String)(DAL.Silos.TaxSelfEmploymentExpense.Fields.EXPENSETYPENAME),
                                1, Nothing, Nothing, gridColumnWidth, AlignmentH.Left, Nothing, AlignmentV.Middle, False, Nothing, Nothing, Nothing, 0, False, False, False, False, False, False, False, False)

                            section.AddItem(
                                infoTile.Data.Rows(0).Field(Of String)(DAL.Silos.TaxSelfEmploymentExpense.Fields.OTHEREXPENSETEXT),
                                1, Nothing, Nothing, gridColumnWidth, AlignmentH.Left, Nothing, AlignmentV.Middle, False, Nothing, Nothing, Nothing, 0, False, False, False, False, False, False, False, False)

                            ' Resolves the expense's currency ID to its code for the fourth
                            ' column. This lookup runs once per expense row and must return
                            ' exactly one row, or the report throws.
                            Dim currency = RENNONOR.DataLayer.Currency.Get(infoTile.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxSelfEmploymentExpense.Fields.CURRENCYID), False, False, Nothing)
                            If currency.Success = False Then Throw New Structures.CacheItemException(currency, False, False)
                            If currency.IsSingleRow = False Then Throw New Structures.CacheItemException(currency, True, False)

                            section.AddItem(
                                         currency.Data.Rows(0).Field(Of String)(DAL.Silos.Currency.Fields.CURRENCYCODE),
                                         1, Nothing, Nothing, gridColumnWidth, AlignmentH.Left, Nothing, AlignmentV.Middle, False, Nothing, Nothing, Nothing, 0, False, False, False, False, False, False, False, False)


                            Dim localCurrencyAmount = infoTile.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxSelfEmploymentExpense.Fields.EXPENSEAMT)
                            ' The format uses comma grouping and two decimals, so 1234.5 renders
                            ' as 1,234.50 and 0.5 renders as 0.50.
                            section.AddDecimalItem(localCurrencyAmount, "{0:###,0.00}", 1, gridColumnWidth, AlignmentH.Left, Nothing, AlignmentV.Middle, False, Nothing, Nothing, Nothing, 0, False, False, False, False, False, False, False, False)

                            Dim exchangeRate = infoTile.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxSelfEmploymentExpense.Fields.PRIORYEAREXPENSEAMTUSD)
                            ' Despite the variable name, this column shows the record's
                            ' PRIORYEAREXPENSEAMTUSD field. That same field feeds the second
                            ' total.
                            section.AddDecimalItem(exchangeRate, "{0:###,0.00}", 1, gridColumnWidth, AlignmentH.Left, Nothing, AlignmentV.Middle, False, Nothing, Nothing, Nothing, 0, False, False, False, False, False, False, False, False)

                            ' The exchange-rate text and the USD amount are drawn in blue. This
                            ' matches the blue footnote about US$ conversion added after all
                            ' grids.
                            section.AddItem(
                                infoTile.Data.Rows(0).Field(Of String)(DAL.Silos.TaxSelfEmploymentExpense.Fields.EXCHANGERATETEXT),
                                1, Nothing, Nothing, gridColumnWidth, AlignmentH.Left, Nothing, AlignmentV.Middle, False, Nothing, System.Drawing.Color.Blue, Nothing, 0, False, False, False, False, False, False, False, False)

                            Dim usdAmount = infoTile.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxSelfEmploymentExpense.Fields.USDEXPENSEAMT)
                            section.AddDecimalItem(usdAmount, "{0:###,0.00}", 1, Nothing, AlignmentH.Left, Nothing, AlignmentV.Middle, False, Nothing, System.Drawing.Color.Blue, Nothing, 0, False, False, False, False, False, False, False, False)

                            'Calculate end of row totals
                            cumulativeMonetary_TaxLiabilityAmountLocalCurrency += infoTile.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxSelfEmploymentExpense.Fields.EXPENSEAMT).GetValueOrDefault
                            cumulativeMonetary_TaxLiabilityPaidUSD += infoTile.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxSelfEmploymentExpense.Fields.PRIORYEAREXPENSEAMTUSD).GetValueOrDefault
                            cumulativeMonetary_TaxLiabilityPaidLocalCurrency += infoTile.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxSelfEmploymentExpense.Fields.USDEXPENSEAMT).GetValueOrDefault

                            ' The totals row is appended right after the last expense row, in the
                            ' same header styling. Its cells line up with the columns: EXPENSEAMT
                            ' sits under column five, PRIORYEAREXPENSEAMTUSD under column six, and
                            ' USDEXPENSEAMT under column eight.
                            If Helpers.IsLast(dr) Then

                                ' Four empty shaded cells fill the business, type, other-text and
                                ' currency columns, so the first total lands in the fifth column.
                                section.AddItem("", 1, Nothing, Nothing, gridColumnWidth, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing, System.Drawing.Color.Black, System.Drawing.Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                                section.AddItem("", 1, Nothing, Nothing, gridColumnWidth, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing, System.Drawing.Color.Black, System.Drawing.Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                                section.AddItem("", 1, Nothing, Nothing, gridColumnWidth, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing, System.Drawing.Color.Black, System.Drawing.Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                                section.AddItem("", 1, Nothing, Nothing, gridColumnWidth, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing, System.Drawing.Color.Black, System.Drawing.Color.DarkGray, 0, False, False, False, False, False, False, False, False)

                                section.AddDecimalItem(cumulativeMonetary_TaxLiabilityAmountLocalCurrency, "{0:###,0.00}", 1, gridColumnWidth, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing, System.Drawing.Color.Black, System.Drawing.Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                                section.AddDecimalItem(cumulativeMonetary_TaxLiabilityPaidUSD, "{0:###,0.00}", 1, gridColumnWidth, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing, System.Drawing.Color.Black, System.Drawing.Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                                ' This empty cell sits under the exchange-rate text column, which
                                ' has no total. It keeps the last total aligned with the USD
                                ' amount column.
                                section.AddItem("", 1, Nothing, Nothing, gridColumnWidth, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing, System.Drawing.Color.Black, System.Drawing.Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                                section.AddDecimalItem(cumulativeMonetary_TaxLiabilityPaidLocalCurrency, "{0:###,0.00}", 1, Nothing, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing, System.Drawing.Color.Black, System.Drawing.Color.DarkGray, 0, False, False, False, False, False, False, False, False)

                            End If

                        End If

                    Next

                    ' Adds the finished grid for this group, followed by a medium spacer, before
                    ' moving on to the next self-employment ID.
                    _report.AddSection(section, SpacerType.Medium)

                Next

                ' Added once, after every group's grid, and only when the question-screen result
                ' was not empty.
                _report.AddTextSection("US$ conversions are made at the IRS standard exchange rate. Spot rates (e.g. for capital gains) will be reviewed as we process your tax return.", Nothing, AlignmentH.Left, AbstractBorderType.Thin, False, False, Nothing, System.Drawing.Color.Blue, Nothing, False, False, False, 0, Nothing, SpacerType.Medium)

            End If

        End Sub


    End Class

End Namespace
