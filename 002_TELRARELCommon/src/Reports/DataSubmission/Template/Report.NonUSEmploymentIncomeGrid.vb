' Adds the non-US employment income part of the report. It first loads screen 18's question data
' and stops, adding nothing, if that data is empty. Otherwise it loads the return's employment
' list, groups the rows by employer ID, and builds one flow section per employer: a caption header
' row, one detail row per employment, and a totals row. Names shown in the detail rows come from
' separate employer, period, income type and currency lookups. A heading goes before the sections
' and an exchange-rate note after them, so both appear even when there are no employments. Any
' failed lookup, or a lookup that must return one row and does not, throws a CacheItemException.
Imports System.Drawing
Imports RalnoRo.Reporting.Constants

Namespace Reports.DataSubmission.Template
    Partial Public Class Report
        Implements RalnoRo.Reporting.Interfaces.IReport
#Region "TaxReturn_NonUSEmploymentIncomeGrid"
        ''' <summary>
        ''' Categories: Income.
        ''' Screen ID: 18.
        ''' </summary>
        Private Sub TaxReturn_NonUSEmploymentIncomeGrid()

            ' The screen 18 result is used only as a gate: a failed fetch throws, and an empty one
            ' exits before the heading or any section is added.
            Dim CacheItem = Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 18, Nothing)
            If Not CacheItem.Success Then Throw New Structures.CacheItemException(CacheItem, False, False)
            If CacheItem.IsEmpty Then Exit Sub

            ' Holds every employment row for the return, unfiltered. An empty result is not an
            ' error; the loop below then runs zero times, and only the heading and the closing
            ' note are written.
            Dim CacheItem_ALSO = Helpers.RENNONOR.DataLayer.TaxEmployment_SimpleList.Get(_taxReturnID, Nothing, Nothing)
            If Not CacheItem_ALSO.Success Then Throw New Structures.CacheItemException(CacheItem_ALSO, False, False)

            ' Written once, ahead of all employer sections, whatever the number of employments.
            _report.AddTextSection("Non-US Employment Income Details", Nothing, AlignmentH.Left, AbstractBorderType.None, True, False, 10.0, Color.Black, Color.LightGray, False, False, False, 0, Nothing, SpacerType.After)

            ' Each distinct employer ID gets its own section. Rows that share an employer are
            ' therefore listed together and totalled together.
            For Each id In Helpers.GeneralHelpers.DistinctValues(Of Integer?)(CacheItem_ALSO.Data, DAL.Silos.TaxEmployment_SimpleList.Fields.TAXEMPLOYERID)

                ' The totals are reset for each employer, so each totals row covers only that
                ' employer's rows. They start at 0 and only ever have non-null values added, so
                ' they never become Nothing.
                Dim total_income_amt As Decimal? = 0
                Dim total_tax_amt As Decimal? = 0
                Dim total_income_conv_amt As Decimal? = 0
                Dim total_tax_conv_amt As Decimal? = 0

                ' Narrows the full list to this employer's rows. Only these rows drive the header,
                ' detail and totals output of this section.
                Dim subdata = Helpers.GeneralHelpers.Filter(CacheItem_ALSO.Data, DAL.Silos.TaxEmployment_SimpleList.Fields.TAXEMPLOYERID, id)

                Dim section = New RalnoRo.Reporting.Sections.FlowTextSection(_report.PageType, 6, Nothing, 0, False)
                ' Column width is a tenth of the page width, rounded by CInt. For example, a width
                ' of 612 gives 61.2, which becomes 61. Nine cells per row get this width; the last
                ' cell of each row passes Nothing instead.
                Dim p As Integer = CInt(_report.PageType.Width / 10)
                For Each row As DataRow In subdata.Rows
                    Dim taxEmploymentID As Integer? = row.Field(Of Integer?)(DAL.Silos.TaxEmployment_SimpleList.Fields.TAXEMPLOYMENTID)
                    ' A row without an employment ID is skipped before the IsFirst and IsLast
                    ' checks. If either check would have matched that row, the header or totals
                    ' row is not written for this section.
                    If Not taxEmploymentID.HasValue Then Continue For

                    ' Every later read uses Rows(0) of this result. Requiring exactly one row
                    ' makes those reads well defined; zero or several rows throw, passing True as
                    ' the second flag.
                    Dim CacheItem_A = Helpers.RENNONOR.DataLayer.TaxEmployment.Get(row.Field(Of Integer?)(DAL.Silos.TaxEmployment_SimpleList.Fields.TAXEMPLOYMENTID), Nothing)
                    If Not CacheItem_A.Success Then Throw New Structures.CacheItemException(CacheItem_A, False, False)
                    If Not CacheItem_A.IsSingleRow Then Throw New Structures.CacheItemException(CacheItem_A, True, False)

                    ' The ten caption cells go in before the first detail row, so each column gets
                    ' its heading. Captions are looked up by screen-control ID together with the
                    ' client, return type, tax year, spouse flag and workflow type. The header,
                    ' like the totals row, uses the black and dark-gray colour pair and a True
                    ' flag that the detail rows leave False.
                    If Helpers.GeneralHelpers.IsFirst(row) Then

                        section.AddItem(Helpers.CaptionHelper.GetScreenControlCaption(37254, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), 1, Nothing, Nothing, p, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing, Color.Black, Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                        section.AddItem(Helpers.CaptionHelper.GetScreenControlCaption(36983, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), 1, Nothing, Nothing, p, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing, Color.Black, Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                        section.AddItem(Helpers.CaptionHelper.GetScreenControlCaption(37694, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), 1, Nothing, Nothing, p, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing, Color.Black, Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                        section.AddItem(Helpers.CaptionHelper.GetScreenControlCaption(37697, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), 1, Nothing, Nothing, p, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing, Color.Black, Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                        section.AddItem(Helpers.CaptionHelper.GetScreenControlCaption(49743, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), 1, Nothing, Nothing, p, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing, Color.Black, Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                        section.AddItem(Helpers.CaptionHelper.GetScreenControlCaption(36980, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), 1, Nothing, Nothing, p, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing, Color.Black, Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                        section.AddItem(Helpers.CaptionHelper.GetScreenControlCaption(36981, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), 1, Nothing, Nothing, p, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing, Color.Black, Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                        section.AddItem(Helpers.CaptionHelper.GetScreenControlCaption(47445, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), 1, Nothing, Nothing, p, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing, Color.Black, Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                        section.AddItem(Helpers.CaptionHelper.GetScreenControlCaption(47446, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), 1, Nothing, Nothing, p, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing, Color.Black, Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                        ' This is the tenth and last cell of the row, so it passes Nothing for the
                        ' width instead of p. The detail row and totals row end the same way.
                        section.AddItem(Helpers.CaptionHelper.GetScreenControlCaption(47447, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), 1, Nothing, Nothing, Nothing, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing, Color.Black, Color.DarkGray, 0, False, False, False, False, False, False, False, False)

                    End If

                    ' The employer is looked up from the employment record's own employer ID
                    ' rather than from the group key. It must resolve to exactly one row, and its
                    ' name fills the first detail cell.
                    Dim CacheItem_B = Helpers.RENNONOR.DataLayer.TaxEmployer.Get(CacheItem_A.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxEmployment.Fields.TAXEMPLOYERID), Nothing)
                    If Not CacheItem_B.Success Then Throw New Structures.CacheItemException(CacheItem_B, False, False)
                    If Not CacheItem_B.IsSingleRow Then Throw New Structures.CacheItemException(CacheItem_B, True, False)
                    section.AddItem(CacheItem_B.Data.Rows(0).Field(Of String)(DAL.Silos.TaxEmployer.Fields.EMPLOYERNAME), 1, Nothing, Nothing, p, AlignmentH.Left, Nothing, AlignmentV.Middle, False, Nothing, Nothing, Nothing, 0, False, False, False, False, False, False, False, False)

                    ' The period lookup takes only the ID. Like the other lookups, it throws
                    ' unless it returns exactly one row.
                    Dim CacheItem_C = Helpers.RENNONOR.DataLayer.TaxPeriod.Get(CacheItem_A.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxEmployment.Fields.TAXPERIODID))
                    If Not CacheItem_C.Success Then Throw New Structures.CacheItemException(CacheItem_C, False, False)
                    If Not CacheItem_C.IsSingleRow Then Throw New Structures.CacheItemException(CacheItem_C, True, False)
                    section.AddItem(CacheItem_C.Data.Rows(0).Field(Of String)(DAL.Silos.TaxPeriod.Fields.TAXPERIODNAME), 1, Nothing, Nothing, p, AlignmentH.Left, Nothing, AlignmentV.Middle, False, Nothing, Nothing, Nothing, 0, False, False, False, False, False, False, False, False)

                    ' The income type name fills the third column. The employment's own free-text
                    ' other-type name follows it.
                    Dim CacheItem_D = Helpers.RENNONOR.DataLayer.IncomeType.Get(CacheItem_A.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxEmployment.Fields.INCOMETYPEID), Nothing)
                    If Not CacheItem_D.Success Then Throw New Structures.CacheItemException(CacheItem_D, False, False)
                    If Not CacheItem_D.IsSingleRow Then Throw New Structures.CacheItemException(CacheItem_D, True, False)
                    section.AddItem(CacheItem_D.Data.Rows(0).Field(Of String)(DAL.Silos.IncomeType.Fields.INCOMETYPENAME), 1, Nothing, Nothing, p, AlignmentH.Left, Nothing, AlignmentV.Middle, False, Nothing, Nothing, Nothing, 0, False, False, False, False, False, False, False, False)

                    ' This free-text value is written as stored, with no lookup, and may be
                    ' Nothing.
                    section.AddItem(CacheItem_A.Data.Rows(0).Field(Of String)(DAL.Silos.TaxEmployment.Fields.OTHERINCOMETYPENAME), 1, Nothing, Nothing, p, AlignmentH.Left, Nothing, AlignmentV.Middle, False, Nothing, Nothing, Nothing, 0, False, False, False, False, False, False, False, False)

                    ' Only the currency code is shown. The amounts that follow are in this
                    ' currency and are not converted here.
                    Dim CacheItem_E = Helpers.RENNONOR.DataLayer.Currency.Get(CacheItem_A.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxEmployment.Fields.CURRENCYID), False, False, Nothing)
                    If Not CacheItem_E.Success Then Throw New Structures.CacheItemException(CacheItem_E, False, False)
                    If Not CacheItem_E.IsSingleRow Then Throw New Structures.CacheItemException(CacheItem_E, True, False)
                    section.AddItem(CacheItem_E.Data.Rows(0).Field(Of String)(DAL.Silos.Currency.Fields.CURRENCYCODE), 1, Nothing, Nothing, p, AlignmentH.Left, Nothing, AlignmentV.Middle, False, Nothing, Nothing, Nothing, 0, False, False, False, False, False, False, False, False)

                    ' The format pattern groups thousands and always shows two decimals. For
                    ' example, 1234567.891 shows as "1,234,567.89" and 0.5 as "0.50".
                    section.AddDecimalItem(CacheItem_A.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxEmployment.Fields.INCOMEAMT), "{0:###,0.00}", 1, p, AlignmentH.Left, Nothing, AlignmentV.Middle, False, Nothing, Nothing, Nothing, 0, False, False, False, False, False, False, False, False)
                    section.AddDecimalItem(CacheItem_A.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxEmployment.Fields.TAXAMT), "{0:###,0.00}", 1, p, AlignmentH.Left, Nothing, AlignmentV.Middle, False, Nothing, Nothing, Nothing, 0, False, False, False, False, False, False, False, False)
                    ' The exchange-rate text and the two US-dollar amounts are drawn in blue. This
                    ' matches the blue note at the end of the report, which explains how these
                    ' converted figures are made.
                    section.AddItem(CacheItem_A.Data.Rows(0).Field(Of String)(DAL.Silos.TaxEmployment.Fields.EXCHANGERATETEXT), 1, Nothing, Nothing, p, AlignmentH.Left, Nothing, AlignmentV.Middle, False, Nothing, Color.Blue, Nothing, 0, False, False, False, False, False, False, False, False)
                    section.AddDecimalItem(CacheItem_A.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxEmployment.Fields.USDINCOMEAMT), "{0:###,0.00}", 1, p, AlignmentH.Left, Nothing, AlignmentV.Middle, False, Nothing, Color.Blue, Nothing, 0, False, False, False, False, False, False, False, False)
                    section.AddDecimalItem(CacheItem_A.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxEmployment.Fields.USDTAXAMT), "{0:###,0.00}", 1, Nothing, AlignmentH.Left, Nothing, AlignmentV.Middle, False, Nothing, Color.Blue, Nothing, 0, False, False, False, False, False, False, False, False)

                    ' A null amount adds zero. For example, incomes of 1,000.00, Nothing and
                    ' 250.50 total 1,250.50. The running totals feed the totals row written after
                    ' the last row.
                    total_income_amt += CacheItem_A.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxEmployment.Fields.INCOMEAMT).GetValueOrDefault()
                    total_tax_amt += CacheItem_A.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxEmployment.Fields.TAXAMT).GetValueOrDefault()
                    total_income_conv_amt += CacheItem_A.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxEmployment.Fields.USDINCOMEAMT).GetValueOrDefault()
                    total_tax_conv_amt += CacheItem_A.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxEmployment.Fields.USDTAXAMT).GetValueOrDefault()

                    ' The totals row has ten cells so it lines up with the header. Five blank
                    ' cells sit under the employer, period, income type, other type and currency
                    ' columns. Next come the income and tax totals, a blank cell under the
                    ' exchange rate, and the two US-dollar totals.
                    If Helpers.GeneralHelpers.IsLast(row) Then
                        section.AddItem(String.Empty, 1, Nothing, Nothing, p, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing, Color.Black, Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                        section.AddItem(String.Empty, 1, Nothing, Nothing, p, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing, Color.Black, Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                        section.AddItem(String.Empty, 1, Nothing, Nothing, p, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing, Color.Black, Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                        section.AddItem(String.Empty, 1, Nothing, Nothing, p, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing, Color.Black, Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                        section.AddItem(String.Empty, 1, Nothing, Nothing, p, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing, Color.Black, Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                        ' This adds the raw income amounts of all the employer's rows. The rows
                        ' are summed as stored, without regard to each row's currency.
                        section.AddDecimalItem(total_income_amt, "{0:###,0.00}", 1, p, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing, Color.Black, Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                        section.AddDecimalItem(total_tax_amt, "{0:###,0.00}", 1, p, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing, Color.Black, Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                        section.AddItem(String.Empty, 1, Nothing, Nothing, p, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing, Color.Black, Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                        section.AddDecimalItem(total_income_conv_amt, "{0:###,0.00}", 1, p, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing, Color.Black, Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                        section.AddDecimalItem(total_tax_conv_amt, "{0:###,0.00}", 1, Nothing, AlignmentH.Left, Nothing, AlignmentV.Middle, True, Nothing, Color.Black, Color.DarkGray, 0, False, False, False, False, False, False, False, False)
                    End If

                Next

                ' The section is added only after all of the employer's rows have been processed.
                ' Each employer section is followed by a spacer.
                _report.AddSection(section, SpacerType.After)

            Next

            ' Added once, after all employer sections. Its blue text matches the colour used for
            ' the converted columns.
            _report.AddTextSection("US$ conversions are made at the IRS standard exchange rate. Spot rates (e.g. for capital gains) will be reviewed as we process your tax return.", Nothing, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Color.Blue, Nothing, False, False, False, 0, Nothing, SpacerType.After)

        End Sub
#End Region

    End Class
End Namespace
