' Adds a US self-employment expense section to the report, as one grid per self-employment. The
' grid is built only when the question screen record fetched for the tax return exists. Expense
' rows come from a summary list and are grouped by self-employment ID. Each expense's full record
' is then loaded to fill one grid row, and a totals row closes the grid. Every data-layer fetch
' that reports failure stops the whole report by throwing CacheItemException.
Imports System.Drawing
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Sections
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Constants.Enums
Imports TELRAREL.Common.Interfaces
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace Reports.DataSubmission.Template

Partial Public Class Report
    Implements RalnoRo.Reporting.Interfaces.IReport

#Region "Privates"

#End Region

#Region "TaxReturn_USSelfEmploymentExpenseGrid"

    ''' <summary>
    ''' Relies on the partial class's shared fields: _taxReturnID, _clientID, _taxReturnTypeID,
    ''' _taxYear, _inclSpouse_IsYes, _workflowTypeID and _report. These must be set before this
    ''' method is called.
    ''' </summary>
    Private Sub TaxReturn_USSelfEmploymentExpenseGrid()

        ' A failed fetch throws. A successful but empty result is not an error; it just skips the
        ' whole section.
        Dim taxReturn_QuestionScreenCacheItem = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 86, Nothing)
        If Not taxReturn_QuestionScreenCacheItem.Success Then Throw New CacheItemException(taxReturn_QuestionScreenCacheItem, False, False)

        If Not taxReturn_QuestionScreenCacheItem.IsEmpty Then

            ' One summary list for the whole return, with rows from all self-employments mixed
            ' together; the loop below splits it up.
            Dim selfEmploymentExpense_USSimpleListCacheItem = RENNONOR.DataLayer.TaxSelfEmploymentExpense_USSimpleList.Get(_taxReturnID, Nothing, Nothing)
            If Not selfEmploymentExpense_USSimpleListCacheItem.Success Then Throw New CacheItemException(selfEmploymentExpense_USSimpleListCacheItem, False, False)

            ' The title is added once, even if the list holds no rows. In that case the title
            ' appears with no grids under it.
            _report.AddTextSection("US Self-Employment Expense Details", Nothing, AlignmentH.Left, BorderType.Outline, True, False, 10, Color.Black, Color.LightGray, False, False, False, 0, Nothing, SpacerType.Medium)

            ' Each distinct self-employment ID gets its own FlowTextSection. So two businesses
            ' produce two separate grids, each with its own header and totals.
            For Each s In GeneralHelpers.DistinctValues(Of Integer?)(selfEmploymentExpense_USSimpleListCacheItem.Data, TaxSelfEmploymentExpense_USSimpleList.Fields.TAXSELFEMPLOYMENTID)

                ' The totals start at 0, not Nothing. Adding GetValueOrDefault keeps them
                ' non-null. A missing amount therefore counts as zero: amounts 120.50, Nothing and
                ' 30 give 150.50.
                Dim athSelfEmployment_TotalAmount As Decimal? = 0
                Dim athSelfEmployment_PriorYearTotalAmount As Decimal? = 0

                Dim foundExpenseRows = GeneralHelpers.Filter(selfEmploymentExpense_USSimpleListCacheItem.Data, TaxSelfEmploymentExpense_USSimpleList.Fields.TAXSELFEMPLOYMENTID, s)

                Dim ft As New RalnoRo.Reporting.Sections.FlowTextSection(_report.PageType, 6, Nothing, 0, False)

                ' This is the width of one column. CInt rounds half to even, so a page width of
                ' 603 gives 603/6 = 100.5, which rounds to 100. The fifth cell of each row gets no
                ' width, so it takes the rest of the line.
                Dim n As Integer = CInt(_report.PageType.Width / 6)
                For Each re As DataRow In foundExpenseRows.Rows

                    Dim x = re.Field(Of Integer?)(TaxSelfEmploymentExpense_USSimpleList.Fields.TAXSELFEMPLOYMENTEXPENSEID)

                    ' Rows without an expense ID add nothing: no cells and no totals. If such a
                    ' row is the group's first or last, that group's header or totals row is not
                    ' written.
                    If x.HasValue Then

                        ' Each row's details come from a separate per-expense fetch, so a group of
                        ' N rows makes N more data-layer calls.
                        Dim selfEmploymentExpenseCi = RENNONOR.DataLayer.TaxSelfEmploymentExpense.Get(re.Field(Of Integer?)(TaxSelfEmploymentExpense_USSimpleList.Fields.TAXSELFEMPLOYMENTEXPENSEID), Nothing)
                        If Not selfEmploymentExpenseCi.Success Then Throw New CacheItemException(selfEmploymentExpenseCi, False, False)
                        ' Exactly one row is required, because every read below uses Rows(0).
                        If Not selfEmploymentExpenseCi.IsSingleRow Then Throw New CacheItemException(selfEmploymentExpenseCi, True, False)

                        ' The header is emitted while handling the first row. Its caption lookup
                        ' receives that row's currency code, which can differ from the currency of
                        ' later rows.
                        If GeneralHelpers.IsFirst(re) Then
                            ft.AddItem(CaptionHelper.GetScreenControlCaption(46882, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, selfEmploymentExpenseCi.Data.Rows(0).Field(Of String)(TaxSelfEmploymentExpense.Fields.CURRENCYCODE), Nothing), 1, Nothing, Nothing, n, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing, Color.Black, Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                            ft.AddItem(CaptionHelper.GetScreenControlCaption(46883, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, selfEmploymentExpenseCi.Data.Rows(0).Field(Of String)(TaxSelfEmploymentExpense.Fields.CURRENCYCODE), Nothing), 1, Nothing, Nothing, n, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing, Color.Black, Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                            ft.AddItem(CaptionHelper.GetScreenControlCaption(37480, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, selfEmploymentExpenseCi.Data.Rows(0).Field(Of String)(TaxSelfEmploymentExpense.Fields.CURRENCYCODE), Nothing), 1, Nothing, Nothing, n, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing, Color.Black, Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                            ft.AddItem(CaptionHelper.GetScreenControlCaption(37336, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, selfEmploymentExpenseCi.Data.Rows(0).Field(Of String)(TaxSelfEmploymentExpense.Fields.CURRENCYCODE), Nothing), 1, Nothing, Nothing, n, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing, Color.Black, Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                            ft.AddItem(CaptionHelper.GetScreenControlCaption(49996, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, selfEmploymentExpenseCi.Data.Rows(0).Field(Of String)(TaxSelfEmploymentExpense.Fields.CURRENCYCODE), Nothing), 1, Nothing, Nothing, Nothing, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing, Color.Black, Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                        End If

                        ' Five cells per row, in the same order as the five header captions:
                        ' business name, expense type, other-expense text, amount and prior-year
                        ' amount.
                        ft.AddItem(selfEmploymentExpenseCi.Data.Rows(0).Field(Of String)(TaxSelfEmploymentExpense.Fields.BUSINESSNAME), 1, Nothing, Nothing, n, AlignmentH.Left, Nothing, AlignmentV.Middle, False, Nothing, Nothing, Nothing, 0, False, False, False, False, False, False, False, False)
                        ft.AddItem(selfEmploymentExpenseCi.Data.Rows(0).Field(Of String)(TaxSelfEmploymentExpense.Fields.EXPENSETYPENAME), 1, Nothing, Nothing, n, AlignmentH.Left, Nothing, AlignmentV.Middle, False, Nothing, Nothing, Nothing, 0, False, False, False, False, False, False, False, False)
                        ft.AddItem(selfEmploymentExpenseCi.Data.Rows(0).Field(Of String)(TaxSelfEmploymentExpense.Fields.OTHEREXPENSETEXT), 1, Nothing, Nothing, n, AlignmentH.Left, Nothing, AlignmentV.Middle, False, Nothing, Nothing, Nothing, 0, False, False, False, False, False, False, False, False)
                        ' The "{0:###,0.00}" format adds thousands separators and always shows two
                        ' decimals, so 1234.5 prints as 1,234.50.
                        ft.AddDecimalItem(selfEmploymentExpenseCi.Data.Rows(0).Field(Of Decimal?)(TaxSelfEmploymentExpense.Fields.EXPENSEAMT), "{0:###,0.00}", 1, n, AlignmentH.Left, Nothing, AlignmentV.Middle, False, Nothing, Nothing, Nothing, 0, False, False, False, False, False, False, False, False)
                        ft.AddDecimalItem(selfEmploymentExpenseCi.Data.Rows(0).Field(Of Decimal?)(TaxSelfEmploymentExpense.Fields.PRIORYEAREXPENSEAMTUSD), "{0:###,0.00}", 1, Nothing, AlignmentH.Left, Nothing, AlignmentV.Middle, False, Nothing, Nothing, Nothing, 0, False, False, False, False, False, False, False, False)

                        athSelfEmployment_TotalAmount += selfEmploymentExpenseCi.Data.Rows(0).Field(Of Decimal?)(TaxSelfEmploymentExpense.Fields.EXPENSEAMT).GetValueOrDefault()
                        athSelfEmployment_PriorYearTotalAmount += selfEmploymentExpenseCi.Data.Rows(0).Field(Of Decimal?)(TaxSelfEmploymentExpense.Fields.PRIORYEAREXPENSEAMTUSD).GetValueOrDefault()

                        ' The totals row is appended after the last row's own cells. Its running
                        ' sums therefore already include that row.
                        If GeneralHelpers.IsLast(re) Then
                            ' Three blank shaded cells fill the text columns so the two totals
                            ' line up under the amount columns.
                            ft.AddItem("", 1, Nothing, Nothing, n, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing, Color.Black, Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                            ft.AddItem("", 1, Nothing, Nothing, n, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing, Color.Black, Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                            ft.AddItem("", 1, Nothing, Nothing, n, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing, Color.Black, Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                            ft.AddDecimalItem(athSelfEmployment_TotalAmount, "{0:###,0.00}", 1, n, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing, Color.Black, Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                            ft.AddDecimalItem(athSelfEmployment_PriorYearTotalAmount, "{0:###,0.00}", 1, Nothing, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing, Color.Black, Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                        End If
                    End If

                Next

                ' Each group's section is added only after all its rows are processed, so grids
                ' appear in the order of the distinct IDs.
                _report.AddSection(ft, SpacerType.Medium)

            Next

        End If

    End Sub

#End Region

End Class

End Namespace
