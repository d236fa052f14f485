' Builds the US equity-based compensation block of a tax return report. It first looks up the
' question-screen record for screen 135 of the current return and uses it as a gate: if that
' lookup returns no data, nothing is written. Otherwise it adds one heading, lists the return's US
' stock option entries, loads each entry in full, and appends one captioned section per populated
' field. Field captions come from CaptionHelper using numeric control ids and the return context
' held in the partial class. Any failed data call throws a CacheItemException, so the report is
' never finished with a partly written block.
Namespace Reports.DataSubmission.Template

    Partial Public Class Report
        Implements RalnoRo.Reporting.Interfaces.IReport


#Region "Class Variables"
#End Region

#Region "Methods"


        ''' <summary>
        ''' Reads the shared fields _taxReturnID, _clientID, _taxReturnTypeID, _taxYear,
        ''' _inclSpouse_IsYes and _workflowTypeID, and writes into _report, so all of them must be
        ''' set before this runs. Sections are appended in a fixed order: heading, then per entry
        ''' employer, compensation type, other type, grant, vest and exercise dates, share count,
        ''' grant price and exercise price.
        ''' </summary>
        Private Sub TaxReturn_USEmploymentStockOptionGrid()
            ' response is the gate lookup, response2 is the list of entries, and response3 is
            ' reassigned for each listed entry.
            Dim response As DAL.Framework.CacheItem = Nothing

            Dim response2 As DAL.Framework.CacheItem = Nothing

            Dim response3 As DAL.Framework.CacheItem = Nothing

            response = Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 135, Nothing)

            ' Every lookup in this method is checked for Success first, and a failure throws with
            ' both flags False.
            If Not response.Success Then
                Throw New Structures.CacheItemException(response, False, False)
            End If

            ' An empty gate result skips the whole block, heading included. A non-empty result
            ' does not guarantee entries, so the heading can still appear with nothing under it.
            If Not response.IsEmpty Then
                response2 = Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption_USSimpleList.Get(_taxReturnID, Nothing)

                If Not response2.Success Then
                    Throw New Structures.CacheItemException(response2, False, False)
                End If

                ' The heading is added once, before the loop, so it is written even when the entry
                ' list has zero rows.
                _report.AddTextSection("US Equity-based Compensation Details",
                                 Nothing,
                                 RalnoRo.Reporting.Constants.AlignmentH.LEFT,
                                 RalnoRo.Reporting.Constants.AbstractBorderType.NONE,
                                 True,
                                 False,
                                 10,
                                 System.Drawing.Color.Black,
                                 System.Drawing.Color.LightGray,
                                 False,
                                 False,
                                 False,
                                 0,
                                 Nothing,
                                 RalnoRo.Reporting.Constants.SpacerType.AFTER)
                ' One pass per listed entry. The list rows supply only the id used to load the
                ' full record.
                For Each row As DataRow In response2.Data.Rows
                    ' Rows with a null id are skipped entirely and get no sections, spacer or
                    ' separator line.
                    If row.Field(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxEmploymentStockOption_USSimpleList.Fields.TAXEMPLOYMENTSTOCKOPTIONID).HasValue Then
                        ' Loads the full entry by id. Each field below is read from the first row
                        ' of this result.
                        response3 = Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption.Get(row.Field(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxEmploymentStockOption_USSimpleList.Fields.TAXEMPLOYMENTSTOCKOPTIONID), Nothing)

                        If Not response3.Success Then
                            Throw New Structures.CacheItemException(response3, False, False)
                        End If
                        ' Zero rows or more than one row are both treated as errors. This throw
                        ' passes True as its first flag, unlike the Success check, so the two
                        ' failures can be told apart.
                        If Not response3.IsSingleRow Then
                            Throw New Structures.CacheItemException(response3, True, False)
                        End If

                        ' Only Nothing is filtered out here. An empty employer name still produces
                        ' a section with a blank value.
                        If response3.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.TaxEmploymentStockOption.Fields.EMPLOYERNAME) IsNot Nothing Then
                            ' Every field section follows the same shape: a caption paragraph with
                            ' second argument False, then a value paragraph with second argument
                            ' True, then AddSection with a spacer after.
                            Dim nonBreakingSection11 As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, RalnoRo.Reporting.Constants.AlignmentH.LEFT, RalnoRo.Reporting.Constants.AbstractBorderType.NONE, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
                            nonBreakingSection11.AddParagraph(TELRAREL.Common.Helpers.CaptionHelper.GetScreenControlCaption(46055, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
                            nonBreakingSection11.AddParagraph(response3.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.TaxEmploymentStockOption.Fields.EMPLOYERNAME), True, Nothing, Nothing, False, False)
                            _report.AddSection(nonBreakingSection11, RalnoRo.Reporting.Constants.SpacerType.AFTER)
                        End If

                        ' The stored value is an id, so the displayed text needs a second lookup
                        ' below. Without that lookup the id itself would not be readable in the
                        ' report.
                        If response3.Data.Rows(0).Field(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxEmploymentStockOption.Fields.COMPENSATIONTYPEID).HasValue Then
                            Dim nonBreakingSection12 As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, RalnoRo.Reporting.Constants.AlignmentH.LEFT, RalnoRo.Reporting.Constants.AbstractBorderType.NONE, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
                            nonBreakingSection12.AddParagraph(TELRAREL.Common.Helpers.CaptionHelper.GetScreenControlCaption(46054, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
                            Dim response4 As DAL.Framework.CacheItem = Nothing
                            ' Resolves the compensation type id to its name. This nested lookup
                            ' can also throw and stop the whole report.
                            response4 = Helpers.RENNONOR.DataLayer.CompensationType.Get(response3.Data.Rows(0).Field(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxEmploymentStockOption.Fields.COMPENSATIONTYPEID), Nothing)

                            If Not response4.Success Then
                                Throw New Structures.CacheItemException(response4, False, False)
                            End If
                            ' The id must match exactly one compensation type row, the same rule
                            ' as for the entry itself.
                            If Not response4.IsSingleRow Then
                                Throw New Structures.CacheItemException(response4, True, False)
                            End If
                            nonBreakingSection12.AddParagraph(response4.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.CompensationType.Fields.COMPENSATIONTYPENAME), True, Nothing, Nothing, False, False)
                            _report.AddSection(nonBreakingSection12, RalnoRo.Reporting.Constants.SpacerType.AFTER)
                        End If

                        ' Shown independently of the compensation type above, so an entry can show
                        ' both sections when both values are set.
                        If response3.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.TaxEmploymentStockOption.Fields.OTHERCOMPENSATIONTYPENAME) IsNot Nothing Then
                            Dim nonBreakingSection13 As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, RalnoRo.Reporting.Constants.AlignmentH.LEFT, RalnoRo.Reporting.Constants.AbstractBorderType.NONE, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
                            nonBreakingSection13.AddParagraph(TELRAREL.Common.Helpers.CaptionHelper.GetScreenControlCaption(46060, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
                            nonBreakingSection13.AddParagraph(response3.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.TaxEmploymentStockOption.Fields.OTHERCOMPENSATIONTYPENAME), True, Nothing, Nothing, False, False)
                            _report.AddSection(nonBreakingSection13, RalnoRo.Reporting.Constants.SpacerType.AFTER)
                        End If

                        ' Date fields are shown only when present. Each value is passed as CStr
                        ' text together with the pattern dd MMM yyyy and a final argument of True,
                        ' which only the date sections use.
                        If response3.Data.Rows(0).Field(Of DateTime?)(TELRAREL.Common.DAL.Silos.TaxEmploymentStockOption.Fields.GRANTDATE).HasValue Then
                            Dim nonBreakingSection14 As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, RalnoRo.Reporting.Constants.AlignmentH.LEFT, RalnoRo.Reporting.Constants.AbstractBorderType.NONE, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
                            nonBreakingSection14.AddParagraph(TELRAREL.Common.Helpers.CaptionHelper.GetScreenControlCaption(46058, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
                            nonBreakingSection14.AddParagraph(CStr(response3.Data.Rows(0).Field(Of DateTime?)(TELRAREL.Common.DAL.Silos.TaxEmploymentStockOption.Fields.GRANTDATE).Value), True, Nothing, "{0:dd MMM yyyy}", False, True)
                            _report.AddSection(nonBreakingSection14, RalnoRo.Reporting.Constants.SpacerType.AFTER)
                        End If

                        ' Same pattern as the grant date, but with its own caption id.
                        If response3.Data.Rows(0).Field(Of DateTime?)(TELRAREL.Common.DAL.Silos.TaxEmploymentStockOption.Fields.VESTDATE).HasValue Then
                            Dim nonBreakingSection15 As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, RalnoRo.Reporting.Constants.AlignmentH.LEFT, RalnoRo.Reporting.Constants.AbstractBorderType.NONE, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
                            nonBreakingSection15.AddParagraph(TELRAREL.Common.Helpers.CaptionHelper.GetScreenControlCaption(49745, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
                            nonBreakingSection15.AddParagraph(CStr(response3.Data.Rows(0).Field(Of DateTime?)(TELRAREL.Common.DAL.Silos.TaxEmploymentStockOption.Fields.VESTDATE).Value), True, Nothing, "{0:dd MMM yyyy}", False, True)
                            _report.AddSection(nonBreakingSection15, RalnoRo.Reporting.Constants.SpacerType.AFTER)
                        End If

                        ' Same pattern as the grant date, but for the exercise date.
                        If response3.Data.Rows(0).Field(Of DateTime?)(TELRAREL.Common.DAL.Silos.TaxEmploymentStockOption.Fields.EXERCISEDATE).HasValue Then
                            Dim nonBreakingSection16 As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, RalnoRo.Reporting.Constants.AlignmentH.LEFT, RalnoRo.Reporting.Constants.AbstractBorderType.NONE, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
                            nonBreakingSection16.AddParagraph(TELRAREL.Common.Helpers.CaptionHelper.GetScreenControlCaption(46056, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
                            nonBreakingSection16.AddParagraph(CStr(response3.Data.Rows(0).Field(Of DateTime?)(TELRAREL.Common.DAL.Silos.TaxEmploymentStockOption.Fields.EXERCISEDATE).Value), True, Nothing, "{0:dd MMM yyyy}", False, True)
                            _report.AddSection(nonBreakingSection16, RalnoRo.Reporting.Constants.SpacerType.AFTER)
                        End If

                        ' The share count uses the pattern ###,0.### with the fifth argument True,
                        ' which only the numeric sections use. Applied to the number 1234.5, that
                        ' pattern gives 1,234.5, keeping at most three decimals.
                        If response3.Data.Rows(0).Field(Of Decimal?)(TELRAREL.Common.DAL.Silos.TaxEmploymentStockOption.Fields.NOOFSHARES).HasValue Then
                            Dim nonBreakingSection17 As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, RalnoRo.Reporting.Constants.AlignmentH.LEFT, RalnoRo.Reporting.Constants.AbstractBorderType.NONE, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
                            nonBreakingSection17.AddParagraph(TELRAREL.Common.Helpers.CaptionHelper.GetScreenControlCaption(49744, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
                            ' CStr uses the current culture, so the text passed in depends on that
                            ' culture's decimal separator before the pattern is considered.
                            nonBreakingSection17.AddParagraph(CStr(response3.Data.Rows(0).Field(Of Decimal?)(TELRAREL.Common.DAL.Silos.TaxEmploymentStockOption.Fields.NOOFSHARES).Value), True, Nothing, "{0:###,0.###}", True, False)
                            _report.AddSection(nonBreakingSection17, RalnoRo.Reporting.Constants.SpacerType.AFTER)
                        End If

                        ' Prices use ###,0.00, which always shows two decimals. For example,
                        ' 1234.5 gives 1,234.50 and 0 gives 0.00, because the leading 0 in the
                        ' pattern keeps a units digit.
                        If response3.Data.Rows(0).Field(Of Decimal?)(TELRAREL.Common.DAL.Silos.TaxEmploymentStockOption.Fields.GRANTPRICE).HasValue Then
                            Dim nonBreakingSection18 As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, RalnoRo.Reporting.Constants.AlignmentH.LEFT, RalnoRo.Reporting.Constants.AbstractBorderType.NONE, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
                            nonBreakingSection18.AddParagraph(TELRAREL.Common.Helpers.CaptionHelper.GetScreenControlCaption(46059, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
                            nonBreakingSection18.AddParagraph(CStr(response3.Data.Rows(0).Field(Of Decimal?)(TELRAREL.Common.DAL.Silos.TaxEmploymentStockOption.Fields.GRANTPRICE).Value), True, Nothing, "{0:###,0.00}", True, False)
                            _report.AddSection(nonBreakingSection18, RalnoRo.Reporting.Constants.SpacerType.AFTER)
                        End If

                        ' Same two-decimal pattern as the grant price, with its own caption id.
                        If response3.Data.Rows(0).Field(Of Decimal?)(TELRAREL.Common.DAL.Silos.TaxEmploymentStockOption.Fields.EXERCISEPRICE).HasValue Then
                            Dim nonBreakingSection19 As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, RalnoRo.Reporting.Constants.AlignmentH.LEFT, RalnoRo.Reporting.Constants.AbstractBorderType.NONE, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
                            nonBreakingSection19.AddParagraph(TELRAREL.Common.Helpers.CaptionHelper.GetScreenControlCaption(46057, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
                            nonBreakingSection19.AddParagraph(CStr(response3.Data.Rows(0).Field(Of Decimal?)(TELRAREL.Common.DAL.Silos.TaxEmploymentStockOption.Fields.EXERCISEPRICE).Value), True, Nothing, "{0:###,0.00}", True, False)
                            _report.AddSection(nonBreakingSection19, RalnoRo.Reporting.Constants.SpacerType.AFTER)
                        End If

                        ' A one-unit vertical gap closes every loaded entry, including the last
                        ' one, whether or not any of its fields were shown.
                        _report.AddVerticalSpacerSection(1, Nothing, False)

                        ' The separator line goes between entries only, so nothing is drawn after
                        ' the entry that IsNotLast reports as the last.
                        If Helpers.GeneralHelpers.IsNotLast(row) Then
                            _report.AddVerticalLineSection()
                        End If
                    End If
                Next
            End If
        End Sub

#End Region

    End Class

End Namespace
