Namespace Reports.DataSubmission.Template
    Partial Public Class Report
        Implements RalnoRo.Reporting.Interfaces.IReport

        Private Sub TaxReturn_FEIEExpenseGrid()

            ' FEIE Expenses (Housing)
            Dim cacheItemFEIE = Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 37, Nothing)
            If Not cacheItemFEIE.Success Then Throw New Structures.CacheItemException(cacheItemFEIE)

            If Not cacheItemFEIE.IsEmpty Then

                Dim feieCache = Helpers.RENNONOR.DataLayer.TaxExpense_FEIEExpenseSimpleList.Get(_taxReturnID)
                If Not feieCache.Success Then Throw New Structures.CacheItemException(feieCache)

                _report.AddTextSection("Foreign Housing Expense Details", , , , True, fontSize:=10, fontColor:=Drawing.Color.Black, backgroundColor:=Drawing.Color.LightGray)

                ' Foreign Housing Expenses
                For Each feieRow As DataRow In feieCache.Data.Rows

                    Dim taxExpenseID = feieRow.Field(Of Integer?)(DAL.Silos.TaxExpense_FEIEExpenseSimpleList.Fields.TAXEXPENSEID)
                    If taxExpenseID.HasValue Then

                        Dim taxExpenseCache = Helpers.RENNONOR.DataLayer.TaxExpense.Get(feieRow.Field(Of Integer?)(DAL.Silos.TaxExpense_FEIEExpenseSimpleList.Fields.TAXEXPENSEID))
                        If Not taxExpenseCache.Success Then Throw New Structures.CacheItemException(taxExpenseCache)
                        If Not taxExpenseCache.IsSingleRow Then Throw New Structures.CacheItemException(taxExpenseCache, True)

                        ' expense type
                        If taxExpenseCache.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxExpense.Fields.EXPENSETYPEID).HasValue Then
                            Dim sec As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)
                            sec.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(37194, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), False)

                            Dim expenseTypeCache = Helpers.RENNONOR.DataLayer.ExpenseType.Get(taxExpenseCache.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxExpense.Fields.EXPENSETYPEID))
                            If Not expenseTypeCache.Success Then Throw New Structures.CacheItemException(expenseTypeCache)
                            If Not expenseTypeCache.IsSingleRow Then Throw New Structures.CacheItemException(expenseTypeCache, True)

                            sec.AddParagraph(expenseTypeCache.Data.Rows(0).Field(Of String)(DAL.Silos.ExpenseType.Fields.EXPENSETYPENAME), True)

                            _report.AddSection(sec)
                        End If

                        ' other expense text
                        If taxExpenseCache.Data.Rows(0).Field(Of String)(DAL.Silos.TaxExpense.Fields.OTHEREXPENSETEXT) IsNot Nothing Then
                            Dim sec As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)
                            sec.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(37195, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), False)
                            sec.AddParagraph(taxExpenseCache.Data.Rows(0).Field(Of String)(DAL.Silos.TaxExpense.Fields.OTHEREXPENSETEXT), True)

                            _report.AddSection(sec)
                        End If

                        ' currency
                        If taxExpenseCache.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxExpense.Fields.CURRENCYID).HasValue Then
                            Dim sec As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)
                            sec.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(37191, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), False)

                            Dim currencyCache = Helpers.RENNONOR.DataLayer.Currency.Get(taxExpenseCache.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxExpense.Fields.CURRENCYID))
                            If Not currencyCache.Success Then Throw New Structures.CacheItemException(currencyCache)
                            If Not currencyCache.IsSingleRow Then Throw New Structures.CacheItemException(currencyCache, True)

                            sec.AddParagraph(currencyCache.Data.Rows(0).Field(Of String)(DAL.Silos.Currency.Fields.CURRENCYCODE), True)

                            _report.AddSection(sec)
                        End If

                        ' expense amount
                        If taxExpenseCache.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxExpense.Fields.EXPENSEAMT).HasValue Then
                            Dim sec As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)
                            sec.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(37192, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), False)
                            sec.AddParagraph(CStr(taxExpenseCache.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxExpense.Fields.EXPENSEAMT).Value), True, Nothing, "{0:###,0.00}", True)

                            _report.AddSection(sec)
                        End If

                        ' Exchange Rate Text
                        If taxExpenseCache.Data.Rows(0).Field(Of String)(DAL.Silos.TaxExpense.Fields.EXCHANGERATETEXT) IsNot Nothing Then
                            Dim sec As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)
                            sec.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(47465, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), False, Drawing.Color.Blue)
                            sec.AddParagraph(taxExpenseCache.Data.Rows(0).Field(Of String)(DAL.Silos.TaxExpense.Fields.EXCHANGERATETEXT), True, Drawing.Color.Blue)

                            _report.AddSection(sec)
                        End If

                        ' Expense Amount (US$)
                        If taxExpenseCache.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxExpense.Fields.USDEXPENSEAMT).HasValue Then
                            Dim sec As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)
                            sec.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(47466, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), False, Drawing.Color.Blue)
                            sec.AddParagraph(CStr(taxExpenseCache.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxExpense.Fields.USDEXPENSEAMT).Value), True, Drawing.Color.Blue, "{0:###,0.00}", True)

                            _report.AddSection(sec)
                        End If

                        _report.AddTextSection("US$ conversions are made at the IRS standard exchange rate. Spot rates (e.g. for capital gains) will be reviewed as we process your tax return.", fontColor:=Drawing.Color.Blue)

                        _report.AddVerticalSpacerSection(1)
                        If Helpers.GeneralHelpers.IsNotLast(feieRow) Then _report.AddVerticalLineSection()

                    End If
                Next
            End If

        End Sub

        Private Sub ForeignTaxCreditGroupSection()

            Dim cacheItem = Helpers.RENNONOR.DataLayer.TaxReturn_QuestionSet.Get(, _taxReturnID, False, True, 5)
            If Not cacheItem.Success Then Throw New Structures.CacheItemException(cacheItem)


            If Not cacheItem.IsEmpty Then
                _report.AddTextSection("Foreign Tax Credit", 1000, RalnoRo.Reporting.Constants.AlignmentH.CENTER, RalnoRo.Reporting.Constants.AbstractBorderType.FULL, True, fontSize:=30, backgroundColor:=Nothing, fontColor:=Nothing, italics:=False, underline:=True, bold:=True)
            End If

        End Sub

        Private Sub ForeignTaxCreditSection()

            Dim cacheItem = Helpers.RENNONOR.DataLayer.TaxReturn_QuestionSet.Get(22, _taxReturnID)
            If Not cacheItem.Success Then Throw New Structures.CacheItemException(cacheItem)

            If Not cacheItem.IsEmpty Then
                _report.AddBookmarkSection("Foreign Tax Credit")
                _report.AddTextSection("Foreign Tax Credit", , , , True, fontSize:=13, fontColor:=Drawing.Color.Black, backgroundColor:=Drawing.Color.DarkGray)
            End If

        End Sub

    End Class
End Namespace
