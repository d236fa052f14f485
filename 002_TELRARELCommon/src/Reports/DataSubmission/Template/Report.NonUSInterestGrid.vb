' Adds a "Non-US Bank Interest Details" block to the report being built in _report, as one part of
' the partial Report class. The method first checks whether the return has any answer for question
' screen 61. If it does, it loads the return's list of non-US interest entries. For each entry it
' loads the full interest record and adds one caption-and-value section for each populated field,
' resolving foreign keys to a type name, a country name or a currency code along the way. Each
' entry ends with a blue note about US$ conversions and a spacer, and entries are divided by a
' line.
Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Constants
Imports System.Drawing
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers

#Region "Organisation Imports"

#End Region

Namespace Reports.DataSubmission.Template
    Partial Public Class Report
        Implements RalnoRo.Reporting.Interfaces.IReport

        ''' <summary>
        ''' Adds sections only to _report and returns nothing. It reads the class fields
        ''' _taxReturnID, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes and
        ''' _workflowTypeID, so these must hold the current return's values before it is called. Any
        ''' failed or unexpected lookup throws a CacheItemException and stops the method, and
        ''' sections already added stay in the report.
        ''' </summary>
        Private Sub TaxReturn_NonUSInterestGrid()
            ' Fetches the stored answers for question screen 61 for this return; the other
            ' arguments are passed as Nothing.
            Dim qst As CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 61, Nothing)
            ' A failed fetch throws at once, so a data-layer error is never treated as "question
            ' not answered".
            If Not qst.Success Then Throw New CacheItemException(qst, False, False)
            ' An empty result means the question was never done, so nothing is added at all, not
            ' even the heading.
            If Not qst.IsEmpty Then 'Test to see if they did the question at all
                ' The simple list supplies only the interest IDs; each full record is fetched one
                ' at a time inside the loop.
                Dim ci As CacheItem = RENNONOR.DataLayer.TaxInterest_NonUSSimpleList.Get(_taxReturnID, Nothing)
                If Not ci.Success Then Throw New CacheItemException(ci, False, False)
                ' The heading is written once, before any rows are read. If the question was
                ' answered but the list has no rows, the heading still appears with nothing under
                ' it.
                _report.AddTextSection("Non-US Bank Interest Details", Nothing, AlignmentH.Left, AbstractBorderType.None, True, False, 10.0, Color.Black, Color.LightGray, False, False, False, 0, Nothing, SpacerType.Normal)

                For Each _row As DataRow In ci.Data.Rows
                    ' Rows with a null TAXINTERESTID are skipped entirely, so they get no fields,
                    ' no note and no separator line.
                    If _row.Field(Of Int32?)(TaxInterest_NonUSSimpleList.Fields.TAXINTERESTID).HasValue Then
                        Dim citmp As CacheItem = RENNONOR.DataLayer.TaxInterest.Get(_row.Field(Of Int32?)(TaxInterest_NonUSSimpleList.Fields.TAXINTERESTID), Nothing)
                        If Not citmp.Success Then Throw New CacheItemException(citmp, False, False)
                        ' The record must come back as a single row, because every check below
                        ' reads only Rows(0).
                        If Not citmp.IsSingleRow Then Throw New CacheItemException(citmp, True, False)

                        ' Each block below follows the same pattern. When the field has a value, a
                        ' new section gets a caption paragraph from CaptionHelper and then a value
                        ' paragraph, and the section is added with a normal spacer. Empty fields
                        ' produce no caption, so each entry may show a different set of lines.
                        If citmp.Data.Rows(0).Field(Of Int32?)(TaxInterest.Fields.TSJTYPEID).HasValue Then
                            Dim _SubTable As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, RalnoRo.Reporting.Constants.AlignmentH.Left, RalnoRo.Reporting.Constants.AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
                            ' The caption comes from the helper by control ID and the current
                            ' return context, so its wording can differ by client, year, return
                            ' type, spouse flag and workflow.
                            _SubTable.AddParagraph(TELRAREL.Common.Helpers.CaptionHelper.GetScreenControlCaption(44444, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False) 'added 11 May 2011
                            ' The stored value is a type ID, so a second lookup resolves it to
                            ' TSJTYPENAME. That lookup must also succeed and return a single row,
                            ' or the report throws.
                            Dim ci2 As CacheItem = RENNONOR.DataLayer.TSJType.Get(citmp.Data.Rows(0).Field(Of Int32?)(TaxInterest.Fields.TSJTYPEID), False, Nothing)
                            If Not ci2.Success Then Throw New CacheItemException(ci2, False, False)
                            If Not ci2.IsSingleRow Then Throw New CacheItemException(ci2, True, False)
                            _SubTable.AddParagraph(ci2.Data.Rows(0).Field(Of String)(TSJType.Fields.TSJTYPENAME), True, Nothing, Nothing, False, False)
                            _report.AddSection(_SubTable, SpacerType.Normal)
                        End If
                        ' Field(Of String) returns Nothing for a DBNull column, so this test skips
                        ' missing bank names. An empty string is not Nothing and would still print
                        ' a caption with a blank value.
                        If citmp.Data.Rows(0).Field(Of String)(TaxInterest.Fields.BANKNAME) IsNot Nothing Then
                            Dim _SubTable As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, RalnoRo.Reporting.Constants.AlignmentH.Left, RalnoRo.Reporting.Constants.AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
                            _SubTable.AddParagraph(TELRAREL.Common.Helpers.CaptionHelper.GetScreenControlCaption(37157, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False) 'added 11 May 2011
                            _SubTable.AddParagraph(citmp.Data.Rows(0).Field(Of String)(TaxInterest.Fields.BANKNAME), True, Nothing, Nothing, False, False)
                            _report.AddSection(_SubTable, SpacerType.Normal)
                        End If

                        If citmp.Data.Rows(0).Field(Of String)(TaxInterest.Fields.BANKACCOUNTNO) IsNot Nothing Then
                            Dim _SubTable As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
                            _SubTable.AddParagraph(TELRAREL.Common.Helpers.CaptionHelper.GetScreenControlCaption(37156, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False) 'added 11 May 2011
                            _SubTable.AddParagraph(citmp.Data.Rows(0).Field(Of String)(TaxInterest.Fields.BANKACCOUNTNO), True, Nothing, Nothing, False, False)
                            _report.AddSection(_SubTable, SpacerType.Normal)
                        End If

                        If citmp.Data.Rows(0).Field(Of Int32?)(TaxInterest.Fields.COUNTRYID).HasValue Then
                            Dim _SubTable As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
                            _SubTable.AddParagraph(TELRAREL.Common.Helpers.CaptionHelper.GetScreenControlCaption(44443, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False) 'added 11 May 2011
                            ' The country ID is resolved to COUNTRYNAME with its own lookup, which
                            ' has the same success and single-row checks as the record lookup.
                            Dim citmp2 As CacheItem = RENNONOR.DataLayer.Country.Get(citmp.Data.Rows(0).Field(Of Int32?)(TaxInterest.Fields.COUNTRYID), False, False, False, Nothing)
                            If Not citmp2.Success Then Throw New CacheItemException(citmp2, False, False)
                            If Not citmp2.IsSingleRow Then Throw New CacheItemException(citmp2, True, False)
                            _SubTable.AddParagraph(citmp2.Data.Rows(0).Field(Of String)(Country.Fields.COUNTRYNAME), True, Nothing, Nothing, False, False)
                            _report.AddSection(_SubTable, SpacerType.Normal)
                        End If
                        If citmp.Data.Rows(0).Field(Of Int32?)(TaxInterest.Fields.CURRENCYID).HasValue Then
                            Dim _SubTable As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
                            _SubTable.AddParagraph(TELRAREL.Common.Helpers.CaptionHelper.GetScreenControlCaption(37158, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False) 'added 11 May 2011
                            ' The currency is shown as CURRENCYCODE, not as a name.
                            Dim citmp2 As CacheItem = RENNONOR.DataLayer.Currency.Get(citmp.Data.Rows(0).Field(Of Int32?)(TaxInterest.Fields.CURRENCYID), False, False, Nothing)
                            If Not citmp2.Success Then Throw New CacheItemException(citmp2, False, False)
                            If Not citmp2.IsSingleRow Then Throw New CacheItemException(citmp2, True, False)
                            _SubTable.AddParagraph(citmp2.Data.Rows(0).Field(Of String)(Currency.Fields.CURRENCYCODE), True, Nothing, Nothing, False, False)
                            _report.AddSection(_SubTable, SpacerType.Normal)
                        End If

                        ' Decimal amounts are converted with CStr and passed with the pattern
                        ' "{0:###,0.00}" and True in the fifth argument. Under .NET formatting,
                        ' that pattern shows 1234.5 as 1,234.50 and 0.3 as 0.30.
                        If citmp.Data.Rows(0).Field(Of Decimal?)(TaxInterest.Fields.INTERESTAMT).HasValue Then
                            Dim _SubTable As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
                            _SubTable.AddParagraph(TELRAREL.Common.Helpers.CaptionHelper.GetScreenControlCaption(37159, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False) 'added 11 May 2011
                            _SubTable.AddParagraph(CStr(citmp.Data.Rows(0).Field(Of Decimal?)(TaxInterest.Fields.INTERESTAMT).Value), True, Nothing, "{0:###,0.00}", True, False)
                            _report.AddSection(_SubTable, SpacerType.Normal)
                        End If
                        ' The tax amount follows the same rule as the interest amount: a null
                        ' value skips the section, but zero is a value and is printed.
                        If citmp.Data.Rows(0).Field(Of Decimal?)(TaxInterest.Fields.TAXAMT).HasValue Then
                            Dim _SubTable As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
                            _SubTable.AddParagraph(TELRAREL.Common.Helpers.CaptionHelper.GetScreenControlCaption(37160, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False) 'added 11 May 2011
                            _SubTable.AddParagraph(CStr(citmp.Data.Rows(0).Field(Of Decimal?)(TaxInterest.Fields.TAXAMT).Value), True, Nothing, "{0:###,0.00}", True, False)
                            _report.AddSection(_SubTable, SpacerType.Normal)
                        End If
                        ' The prior-year USD interest uses the same formatting and is still drawn
                        ' in the default colour, not blue.
                        If citmp.Data.Rows(0).Field(Of Decimal?)(TaxInterest.Fields.PRIORYEARINTERESTAMTUSD).HasValue Then
                            Dim _SubTable As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
                            _SubTable.AddParagraph(TELRAREL.Common.Helpers.CaptionHelper.GetScreenControlCaption(49839, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False) 'added 11 May 2011
                            _SubTable.AddParagraph(CStr(citmp.Data.Rows(0).Field(Of Decimal?)(TaxInterest.Fields.PRIORYEARINTERESTAMTUSD).Value), True, Nothing, "{0:###,0.00}", True, False)
                            _report.AddSection(_SubTable, SpacerType.Normal)
                        End If

                        'Col 10 (~Col 8)
                        If citmp.Data.Rows(0).Field(Of String)(TaxInterest.Fields.EXCHANGERATETEXT) IsNot Nothing Then
                            ' This block and the two USD amount blocks pass Color.Blue for both
                            ' the caption and the value, which sets them apart from the earlier
                            ' fields.
                            Dim _SubTable As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
                            _SubTable.AddParagraph(TELRAREL.Common.Helpers.CaptionHelper.GetScreenControlCaption(47481, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Color.Blue, Nothing, False, False)
                            _SubTable.AddParagraph(citmp.Data.Rows(0).Field(Of String)(TaxInterest.Fields.EXCHANGERATETEXT), True, Color.Blue, Nothing, False, False)
                            _report.AddSection(_SubTable, SpacerType.Normal)
                        End If
                        ' The USD interest is printed as stored; no conversion with the
                        ' exchange-rate text happens here.
                        If citmp.Data.Rows(0).Field(Of Decimal?)(TaxInterest.Fields.USDINTERESTAMT).HasValue Then
                            Dim _SubTable As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
                            _SubTable.AddParagraph(TELRAREL.Common.Helpers.CaptionHelper.GetScreenControlCaption(47482, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Color.Blue, Nothing, False, False)
                            _SubTable.AddParagraph(CStr(citmp.Data.Rows(0).Field(Of Decimal?)(TaxInterest.Fields.USDINTERESTAMT).Value), True, Color.Blue, "{0:###,0.00}", True, False)
                            _report.AddSection(_SubTable, SpacerType.Normal)
                        End If
                        ' The USD tax amount is the last field block. After it, every counted
                        ' entry gets the same closing note.
                        If citmp.Data.Rows(0).Field(Of Decimal?)(TaxInterest.Fields.USDTAXAMT).HasValue Then
                            Dim _SubTable As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
                            _SubTable.AddParagraph(TELRAREL.Common.Helpers.CaptionHelper.GetScreenControlCaption(47483, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Color.Blue, Nothing, False, False)
                            _SubTable.AddParagraph(CStr(citmp.Data.Rows(0).Field(Of Decimal?)(TaxInterest.Fields.USDTAXAMT).Value), True, Color.Blue, "{0:###,0.00}", True, False)
                            _report.AddSection(_SubTable, SpacerType.Normal)
                        End If


                        ' The blue note is added once for each interest record, not once per
                        ' report, so three entries produce three copies.
                        _report.AddTextSection("US$ conversions are made at the IRS standard exchange rate. Spot rates (e.g. for capital gains) will be reviewed as we process your tax return.", Nothing, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Color.Blue, Nothing, False, False, False, 0, Nothing, SpacerType.Normal)   'text added 17 June 2011
                        ' The vertical spacer separates the note from whatever follows, whether
                        ' that is a divider line or the next report part.
                        _report.AddVerticalSpacerSection(1, Nothing, False)

                        ' A dividing line is drawn only when IsNotLast reports that this row is
                        ' not the last one, so no trailing line appears after the final entry.
                        If TELRAREL.Common.Helpers.GeneralHelpers.IsNotLast(_row) Then
                            _report.AddVerticalLineSection()
                        End If
                    End If
                Next
            End If
        End Sub

    End Class


End Namespace
