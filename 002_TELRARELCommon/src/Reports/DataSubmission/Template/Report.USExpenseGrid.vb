' Builds the "Itemized Expenses in the US" part of the data submission report for the current tax
' return, as a grid with a header row, one row per expense and a totals row. A question-screen
' lookup for the return decides whether the part appears at all. When it does, the simple expense
' list supplies expense IDs. Each ID is resolved to its full expense record and then to its
' expense type, and the cells are appended one by one into a single flow text section. Any failed
' lookup, or a detail lookup that does not return exactly one row, raises CacheItemException. When
' that happens nothing further is added.
Imports System.Drawing
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Models
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Namespace Reports.DataSubmission.Template
    Partial Public Class Report
        Implements IReport


        ''' <summary>
        ''' Relies on the partial class's _taxReturnID, _clientID, _taxReturnTypeID, _taxYear,
        ''' _inclSpouse_IsYes and _workflowTypeID fields and on _report, so these must be set before
        ''' the method is called.
        ''' </summary>
        Private Sub TaxReturn_USExpenseGrid()
            Dim returnCache As CacheItem = Nothing
            ' An empty result here skips the whole part, heading included, while a failed lookup
            ' throws instead of skipping.
            returnCache = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing,
                _taxReturnID,
                35,
                Nothing)
            If Not returnCache.Success Then Throw New CacheItemException(returnCache, False, False)

            If Not returnCache.IsEmpty Then
                Dim expenseCache As CacheItem = Nothing
                ' Each row of this list is used only for its TAXEXPENSEID and its first/last
                ' position; every displayed value comes from the per-expense lookups below.
                expenseCache = RENNONOR.DataLayer.TaxExpense_USExpenseSimpleList.Get(_taxReturnID, Nothing)
                If Not expenseCache.Success Then Throw New CacheItemException(expenseCache, False, False)


                ' The heading is added before any rows are inspected, so a return with an empty
                ' expense list still gets the heading followed by an empty grid section.
                _report.AddTextSection(
                    "Itemized Expenses in the US",
                    Nothing,
                    AlignmentH.Left,
                    AbstractBorderType.None,
                    True,
                    False,
                    10,
                    Color.Black,
                    Color.LightGray,
                    False,
                    False,
                    False,
                    0,
                    Nothing,
                    SpacerType.Large
                    )

                ' Both totals start at 0 and only receive GetValueOrDefault values, so they stay
                ' non-null; amounts of 100.50, null and 20 give a total of 120.50.
                Dim pricipalAmtTotal As Decimal? = 0
                Dim priorPricipalAmtTotal As Decimal? = 0
                ' Every header, data and total cell goes into this one section, which is added to
                ' the report only after the loop.
                Dim historySect As New FlowTextSection(_report.PageType, 6, Nothing, 0, False)
                ' Four of the five cells in each row use this width, and the fifth passes Nothing
                ' so its width is left to FlowTextSection; a page width of 595 gives 119.
                Dim columnWidth As Integer = CInt(_report.PageType.Width / 5)

                For Each dr As DataRow In expenseCache.Data.Rows
                    Dim expenseRowID As Int32? = dr.Field(Of Int32?)(TaxExpense_USExpenseSimpleList.Fields.TAXEXPENSEID)
                    ' A row with a null ID is skipped entirely, including its IsFirst and IsLast
                    ' checks, so a null first row means no header row and a null last row means no
                    ' totals row.
                    If expenseRowID.HasValue Then
                        Dim expenseCache2 As CacheItem = RENNONOR.DataLayer.TaxExpense.Get(dr.Field(Of Int32?)(TaxExpense_USExpenseSimpleList.Fields.TAXEXPENSEID), Nothing)
                        If Not expenseCache2.Success Then Throw New CacheItemException(expenseCache2, False, False)
                        ' The success check covers a failed lookup, while this one throws with a
                        ' different flag when the expense ID matches zero or several records.
                        If Not expenseCache2.IsSingleRow Then Throw New CacheItemException(expenseCache2, True, False)

                        ' The header is built while handling the first row because its captions
                        ' take that first expense's currency code as an argument.
                        If GeneralHelpers.IsFirst(dr) Then
                            With historySect
                                .AddItem(CaptionHelper.GetScreenControlCaption(47222, _clientID, _taxReturnTypeID, _taxYear,
                                    _inclSpouse_IsYes, _workflowTypeID, True, expenseCache2.Data.Rows(0).Field(Of String)(
                                        TaxExpense.Fields.CURRENCYCODE), Nothing),
                                    1, Nothing, Nothing, columnWidth, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing,
                                    Color.Black, Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                                .AddItem(CaptionHelper.GetScreenControlCaption(47223, _clientID, _taxReturnTypeID, _taxYear,
                                    _inclSpouse_IsYes, _workflowTypeID, True, expenseCache2.Data.Rows(0).Field(Of String)(
                                        TaxExpense.Fields.CURRENCYCODE), Nothing),
                                    1, Nothing, Nothing, columnWidth, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing,
                                    Color.Black, Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                                .AddItem(CaptionHelper.GetScreenControlCaption(47329, _clientID, _taxReturnTypeID, _taxYear,
                                    _inclSpouse_IsYes, _workflowTypeID, True, expenseCache2.Data.Rows(0).Field(Of String)(
                                        TaxExpense.Fields.CURRENCYCODE), Nothing),
                                    1, Nothing, Nothing, columnWidth, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing,
                                    Color.Black, Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                                .AddItem(CaptionHelper.GetScreenControlCaption(47220, _clientID, _taxReturnTypeID, _taxYear,
                                    _inclSpouse_IsYes, _workflowTypeID, True, expenseCache2.Data.Rows(0).Field(Of String)(
                                        TaxExpense.Fields.CURRENCYCODE), Nothing),
                                    1, Nothing, Nothing, columnWidth, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing,
                                    Color.Black, Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                                ' Like the other last-column cells, this caption has no fixed
                                ' width.
                                .AddItem(CaptionHelper.GetScreenControlCaption(49850, _clientID, _taxReturnTypeID, _taxYear,
                                    _inclSpouse_IsYes, _workflowTypeID, True, expenseCache2.Data.Rows(0).Field(Of String)(
                                        TaxExpense.Fields.CURRENCYCODE), Nothing),
                                    1, Nothing, Nothing, Nothing, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing,
                                    Color.Black, Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                            End With
                        End If


                        ' The expense type ID taken from the full expense record is resolved here,
                        ' and it must match exactly one expense type row.
                        Dim expenseCache3 As CacheItem = RENNONOR.DataLayer.ExpenseType.Get(
                                expenseCache2.Data.Rows(0).Field(Of Int32?)(TaxExpense.Fields.EXPENSETYPEID), Nothing, False, Nothing)
                        If Not expenseCache3.Success Then Throw New CacheItemException(expenseCache3, False, False)
                        If Not expenseCache3.IsSingleRow Then Throw New CacheItemException(expenseCache3, True, False)

                        With historySect
                            ' Data cells follow the header order: type name, other-expense text,
                            ' currency code, amount and prior-year USD amount, each non-bold with
                            ' default colours.
                            .AddItem(
                                expenseCache3.Data.Rows(0).Field(Of String)(ExpenseType.Fields.EXPENSETYPENAME),
                                1, Nothing, Nothing, columnWidth, AlignmentH.Left, Nothing, AlignmentV.Middle, False, Nothing,
                                Nothing, Nothing, 0, False, False, False, False, False, False, False, False
                                )
                            .AddItem(
                                expenseCache2.Data.Rows(0).Field(Of String)(TaxExpense.Fields.OTHEREXPENSETEXT),
                                1, Nothing, Nothing, columnWidth, AlignmentH.Left, Nothing, AlignmentV.Middle, False, Nothing,
                                Nothing, Nothing, 0, False, False, False, False, False, False, False, False
                                )
                            .AddItem(
                                expenseCache2.Data.Rows(0).Field(Of String)(TaxExpense.Fields.CURRENCYCODE),
                                1, Nothing, Nothing, columnWidth, AlignmentH.Left, Nothing, AlignmentV.Middle, False, Nothing,
                                Nothing, Nothing, 0, False, False, False, False, False, False, False, False)
                            ' The format gives group separators and two decimals, so 1234.5 is
                            ' shown as 1,234.50 with the current culture's separators.
                            .AddDecimalItem(
                                expenseCache2.Data.Rows(0).Field(Of Decimal?)(TaxExpense.Fields.EXPENSEAMT),
                                "{0:###,0.00}",
                                1, columnWidth, AlignmentH.Left, Nothing, AlignmentV.Middle, False, Nothing,
                                Nothing, Nothing, 0, False, False, False, False, False, False, False, False)
                            ' As the last cell of the row, this one passes Nothing in the width
                            ' slot that the other decimal cell fills with columnWidth.
                            .AddDecimalItem(
                                expenseCache2.Data.Rows(0).Field(Of Decimal?)(TaxExpense.Fields.PRIORYEAREXPENSEAMTUSD),
                                "{0:###,0.00}",
                                1, Nothing, AlignmentH.Left, Nothing, AlignmentV.Middle, False, Nothing,
                                Nothing, Nothing, 0, False, False, False, False, False, False, False, False)
                        End With

                        ' Amounts are added as stored, whatever each row's currency code, and a
                        ' null amount counts as zero.
                        pricipalAmtTotal += expenseCache2.Data.Rows(0).Field(Of Decimal?)(TaxExpense.Fields.EXPENSEAMT).GetValueOrDefault()
                        priorPricipalAmtTotal += expenseCache2.Data.Rows(0).Field(Of Decimal?)(TaxExpense.Fields.
                                                                                               PRIORYEAREXPENSEAMTUSD).GetValueOrDefault()

                        ' The totals row is written only while handling the last list row, after
                        ' that row's own amounts have been added to the totals.
                        If GeneralHelpers.IsLast(dr) Then
                            With historySect
                                ' Three blank bold cells fill the type, text and currency columns
                                ' so that the two totals line up under the amount columns.
                                .AddItem(
                                    "",
                                    1, Nothing, Nothing, columnWidth, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing,
                                    Color.Black, Color.DarkGray, 0, False, False, False, False, False, False, False, False
                                    )
                                .AddItem(
                                    "",
                                    1, Nothing, Nothing, columnWidth, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing,
                                    Color.Black, Color.DarkGray, 0, False, False, False, False, False, False, False, False
                                    )
                                .AddItem(
                                    "",
                                    1, Nothing, Nothing, columnWidth, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing,
                                    Color.Black, Color.DarkGray, 0, False, False, False, False, False, False, False, False
                                    )
                                ' Totals use the same format and header styling as the header row,
                                ' so 120.5 is shown as 120.50.
                                .AddDecimalItem(
                                    pricipalAmtTotal,
                                    "{0:###,0.00}",
                                    1, columnWidth, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing,
                                    Color.Black, Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                                .AddDecimalItem(
                                    priorPricipalAmtTotal,
                                    "{0:###,0.00}",
                                    1, Nothing, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing,
                                    Color.Black, Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                            End With
                        End If

                    End If
                Next

                ' This call sits inside the non-empty branch, so when the question-screen lookup
                ' is empty neither the heading nor this section is added.
                _report.AddSection(historySect, SpacerType.Large)
            End If

        End Sub

    End Class
End Namespace
