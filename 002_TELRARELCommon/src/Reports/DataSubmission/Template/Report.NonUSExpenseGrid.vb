' Renders a grid of a tax return's non-US itemized expenses, but only when question-screen data
' exists for the return. It loads the return's non-US expense list, then loads each listed
' expense's record, expense type and currency through the data layer, writing seven cells per row
' into one flow section. A header row of captions comes before the first row and a totals row
' after the last, with three running sums kept across the loop. The section goes into _report
' after a title and before an exchange-rate note.
Imports System.Drawing
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Models
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers

Namespace Reports.DataSubmission.Template
Partial Public Class Report
    Implements IReport

    Private Sub TaxReturn_NonUSExpenseGrid()
        Dim ci As CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, CType(36, Integer?))
        ' A failed lookup throws a CacheItemException instead of skipping. An empty result skips
        ' the title, grid and note entirely.
        If Not ci.Success Then Throw New CacheItemException(ci)
        If Not ci.IsEmpty Then
            Dim ci_NonUSExpenseSimpleList As CacheItem = RENNONOR.DataLayer.TaxExpense_NonUSExpenseSimpleList.Get(_taxReturnID)
            If Not ci_NonUSExpenseSimpleList.Success Then Throw New CacheItemException(ci_NonUSExpenseSimpleList)

            _report.AddTextSection("Itemized Expenses outside the US", , , , True, False, 10, Color.Black, Color.LightGray)
            ' The totals start at zero and only ever add GetValueOrDefault results, so they never
            ' become Nothing and a null amount counts as zero: 100.50, Nothing and 20 sum to
            ' 120.50.
            Dim TotalExpenseAmtUSDExclusions As Decimal? = 0.00
            Dim TotalPriorYearExpenseAMtUSD As Decimal? = 0.00
            Dim TotalExpenseAmtUSD As Decimal? = 0.00
            Dim ns As New FlowTextSection(_report.PageType, 6)
            ' Each column gets a seventh of the page width, rounded by CInt to the nearest integer
            ' (ties go to even), so a width of 700 gives 100. The last cell of every row is passed
            ' Nothing for its width instead.
            Dim w As Integer = CInt(_report.PageType.Width / 7)
            For Each dr As Data.DataRow In ci_NonUSExpenseSimpleList.Data.Rows
                ' A row without a TAXEXPENSEID is skipped whole, including the first and last
                ' checks. If the list's first or last row lacks an ID, the header or the totals
                ' row is not written.
                If dr.Field(Of Integer?)(DAL.Silos.TaxExpense_NonUSExpenseSimpleList.Fields.TAXEXPENSEID).HasValue Then
                    Dim ci_Expense As CacheItem = RENNONOR.DataLayer.TaxExpense.Get(dr.Field(Of Integer?)(DAL.Silos.TaxExpense_NonUSExpenseSimpleList.Fields.TAXEXPENSEID))
                    If Not ci_Expense.Success Then Throw New CacheItemException(ci_Expense)
                    ' Each lookup for an expense, expense type or currency must return exactly one
                    ' row; any other count throws.
                    If Not ci_Expense.IsSingleRow Then Throw New CacheItemException(ci_Expense, True)
                    ' The seven captions follow the same column order as the data cells written
                    ' below and share the DarkGray background of the totals row.
                    If GeneralHelpers.IsFirst(dr) Then
                        ns.AddItem(CaptionHelper.GetScreenControlCaption(47231, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), 1, Nothing, Nothing, w, AlignmentH.Left, , , True, , Color.Black, Color.DarkGray)
                        ns.AddItem(CaptionHelper.GetScreenControlCaption(47232, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), 1, Nothing, Nothing, w, AlignmentH.Left, , , True, , Color.Black, Color.DarkGray)
                        ns.AddItem(CaptionHelper.GetScreenControlCaption(47228, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), 1, Nothing, Nothing, w, AlignmentH.Left, , , True, , Color.Black, Color.DarkGray)
                        ns.AddItem(CaptionHelper.GetScreenControlCaption(47229, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), 1, Nothing, Nothing, w, AlignmentH.Left, , , True, , Color.Black, Color.DarkGray)
                        ns.AddItem(CaptionHelper.GetScreenControlCaption(49851, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), 1, Nothing, Nothing, w, AlignmentH.Left, , , True, , Color.Black, Color.DarkGray)
                        ns.AddItem(CaptionHelper.GetScreenControlCaption(47467, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), 1, Nothing, Nothing, w, AlignmentH.Left, , , True, , Color.Black, Color.DarkGray)
                        ns.AddItem(CaptionHelper.GetScreenControlCaption(47468, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), 1, Nothing, Nothing, Nothing, AlignmentH.Left, , , True, , Color.Black, Color.DarkGray)
                    End If
                    Dim ci_ExpenseType As CacheItem = RENNONOR.DataLayer.ExpenseType.Get(ci_Expense.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxExpense.Fields.ExpenseTypeID), , False)
                    If Not ci_ExpenseType.Success Then Throw New CacheItemException(ci_ExpenseType)
                    If Not ci_ExpenseType.IsSingleRow Then Throw New CacheItemException(ci_ExpenseType, True)

                    ' Data cells follow this order: type name, other-expense text, currency code,
                    ' amount, prior-year USD amount, exchange-rate text and USD amount. The last
                    ' two are drawn in blue.
                    ns.AddItem(ci_ExpenseType.Data.Rows(0).Field(Of String)(DAL.Silos.ExpenseType.Fields.ExpenseTypeName), 1, Nothing, Nothing, w, AlignmentH.Left, , , False)
                    ns.AddItem(ci_Expense.Data.Rows(0).Field(Of String)(DAL.Silos.TaxExpense.Fields.OtherExpenseText), 1, Nothing, Nothing, w, AlignmentH.Left, , , False)

                    Dim ci_Currency As CacheItem = RENNONOR.DataLayer.Currency.Get(ci_Expense.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxExpense.Fields.CurrencyID), False, False)
                    If Not ci_Currency.Success Then Throw New CacheItemException(ci_Currency)
                    If Not ci_Currency.IsSingleRow Then Throw New CacheItemException(ci_Currency, True)

                    ns.AddItem(ci_Currency.Data.Rows(0).Field(Of String)(DAL.Silos.Currency.Fields.CurrencyCode), 1, Nothing, Nothing, w, AlignmentH.Left, , , False)
                    ' The format adds group separators and two decimals, so 1234.5 shows as
                    ' 1,234.50 and 0.5 as 0.50.
                    ns.AddDecimalItem(ci_Expense.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxExpense.Fields.ExpenseAmt), "{0:###,0.00}", 1, w, AlignmentH.Left, , , False)
                    ns.AddDecimalItem(ci_Expense.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxExpense.Fields.PriorYearExpenseAmtUSD), "{0:###,0.00}", 1, w, AlignmentH.Left, , , False)
                    ns.AddItem(ci_Expense.Data.Rows(0).Field(Of String)(DAL.Silos.TaxExpense.Fields.ExchangeRateText), 1, Nothing, Nothing, w, AlignmentH.Left, , , False, , Color.Blue, Nothing)
                    ns.AddDecimalItem(ci_Expense.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxExpense.Fields.USDExpenseAmt), "{0:###,0.00}", 1, Nothing, AlignmentH.Left, , , False, , Color.Blue, Nothing)

                    ' This total adds each ExpenseAmt as stored, with no conversion applied here.
                    TotalExpenseAmtUSDExclusions += ci_Expense.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxExpense.Fields.ExpenseAmt).GetValueOrDefault()
                    TotalPriorYearExpenseAMtUSD += ci_Expense.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxExpense.Fields.PriorYearExpenseAmtUSD).GetValueOrDefault()
                    TotalExpenseAmtUSD += ci_Expense.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxExpense.Fields.USDExpenseAmt).GetValueOrDefault()

                    If GeneralHelpers.IsLast(dr) Then
                        ' The totals row leaves the type, text and currency columns blank and
                        ' places the two amount totals under their columns. It blanks the
                        ' exchange-rate column and ends with the USD total, keeping seven cells.
                        ns.AddItem("", 1, Nothing, Nothing, w, AlignmentH.Left, , , True, , Color.Black, Color.DarkGray)
                        ns.AddItem("", 1, Nothing, Nothing, w, AlignmentH.Left, , , True, , Color.Black, Color.DarkGray)
                        ns.AddItem("", 1, Nothing, Nothing, w, AlignmentH.Left, , , True, , Color.Black, Color.DarkGray)
                        ns.AddDecimalItem(TotalExpenseAmtUSDExclusions, "{0:###,0.00}", 1, w, AlignmentH.Left, , , True, , Color.Black, Color.DarkGray)
                        ns.AddDecimalItem(TotalPriorYearExpenseAMtUSD, "{0:###,0.00}", 1, w, AlignmentH.Left, , , True, , Color.Black, Color.DarkGray)
                        ns.AddItem("", 1, Nothing, Nothing, w, AlignmentH.Left, , , True, , Color.Black, Color.DarkGray)
                        ns.AddDecimalItem(TotalExpenseAmtUSD, "{0:###,0.00}", 1, Nothing, AlignmentH.Left, , , True, , Color.Black, Color.DarkGray)
                    End If
                End If
            Next
            ' The section is added once, after the loop. With an empty expense list, the title, an
            ' empty section and the note are still added.
            _report.AddSection(ns)

            _report.AddTextSection("US$ conversions are made at the IRS standard exchange rate. Spot rates (e.g. for capital gains) will be reviewed as we process your tax return.", , , , False, False, Nothing, Color.Blue)
        End If
    End Sub
End Class
End Namespace
