' Adds the alimony-received, health savings account distribution and adjustments-and-deductions
' parts of a tax return's data-submission report, all appending to the shared _report in call
' order. Each method first asks the data layer whether question data exists for the current
' _taxReturnID and does nothing further when the result is empty. Each shown value is added as a
' bordered non-breaking section that pairs a caption from CaptionHelper with the stored answer.
' Any failed lookup, or any expected single row that is not exactly one row, throws
' CacheItemException and stops the build, but sections added earlier stay on _report.
Imports RalnoRo.Reporting
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Imports System.Drawing

Namespace Reports.DataSubmission.Template

    Partial Public Class Report


        ''' <summary>
        ''' Writes one block per alimony record linked to the return, each followed by the fixed
        ''' exchange-rate notice and a spacer.
        ''' </summary>
        Private Sub TaxReturn_AlimonyReceivedGrid()

            ' The section is gated on the question-screen lookup for this return; screen 140 is
            ' passed as it stands.
            Dim trqc As CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 140, Nothing)
            If Not trqc.Success Then Throw New CacheItemException(trqc, False, False)

            ' An empty question-screen result skips the whole part, header included, so no
            ' "Alimony Received Details" title appears.
            If Not trqc.IsEmpty Then
                ' This list supplies only record keys; each record's full details are fetched one
                ' by one inside the loop.
                Dim tralc As CacheItem = RENNONOR.DataLayer.TaxAlimony_ReceivedSimpleList.Get(_taxReturnID, Nothing)
                If Not tralc.Success Then Throw New CacheItemException(tralc, False, False)

                ' The header is added before the loop, so a return whose list holds no rows still
                ' shows the header with nothing under it.
                _report.AddTextSection("Alimony Received Details", Nothing, RalnoRo.Reporting.Constants.AlignmentH.Left, RalnoRo.Reporting.Constants.AbstractBorderType.Border, True, False, 10, Color.Black, Color.LightGray, False, False, False, 0, Nothing, RalnoRo.Reporting.Constants.SpacerType.Normal)

                ' Rows are processed in the order the list returns them, and that order becomes
                ' the order of the blocks in the report.
                For Each dr As DataRow In tralc.Data.Rows
                    Dim iPK_TaxAlimonyID As Int32? = dr.Field(Of Int32?)(TaxAlimony_ReceivedSimpleList.Fields.TAXALIMONYID)
                    ' A row with a null key is skipped entirely and adds no notice, spacer or
                    ' divider.
                    If iPK_TaxAlimonyID.HasValue Then
                        ' The key is read again from the row instead of reusing iPK_TaxAlimonyID;
                        ' both reads give the same nullable value.
                        Dim tac As CacheItem = RENNONOR.DataLayer.TaxAlimony.Get(dr.Field(Of Integer?)(TaxAlimony_ReceivedSimpleList.Fields.TAXALIMONYID), Nothing)
                        If Not tac.Success Then Throw New CacheItemException(tac, False, False)
                        ' Unlike the failure check above, a record that is not exactly one row
                        ' throws with True as the second argument.
                        If Not tac.IsSingleRow Then Throw New CacheItemException(tac, True, False)

                        ' DataRow.Field returns Nothing for a DBNull column, so each optional
                        ' field below adds a section only when it holds a value.
                        Dim iFK_TSJTypeID As Int32? = tac.Data.Rows(0).Field(Of Int32?)(TaxAlimony.Fields.TSJTYPEID)
                        If iFK_TSJTypeID.HasValue Then
                            ' The caption goes in a plain paragraph and the answer in a second
                            ' paragraph with True as its second argument, which is how each
                            ' section below pairs label and answer.
                            Dim ntsST1 As New Sections.NonBreakingTextSection(_report.PageType, RalnoRo.Reporting.Constants.AlignmentH.Left, RalnoRo.Reporting.Constants.AbstractBorderType.Border, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
                            ntsST1.AddParagraph(CaptionHelper.GetScreenControlCaption(46649, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
                            ' The type key is turned into its display name through a separate
                            ' lookup, and that lookup must also return exactly one row.
                            Dim cTSJ As CacheItem = RENNONOR.DataLayer.TSJType.Get(tac.Data.Rows(0).Field(Of Integer?)(TaxAlimony.Fields.TSJTYPEID), False, Nothing)
                            If Not cTSJ.Success Then Throw New CacheItemException(cTSJ, False, False)
                            If Not cTSJ.IsSingleRow Then Throw New CacheItemException(cTSJ, True, False)
                            ntsST1.AddParagraph(cTSJ.Data.Rows(0).Field(Of String)(TSJType.Fields.TSJTYPENAME), True, Nothing, Nothing, False, False)
                            _report.AddSection(ntsST1, RalnoRo.Reporting.Constants.SpacerType.Normal)
                        End If

                        ' datValue is used only for the null test; the paragraph below reads the
                        ' column again and calls .Value, which is safe because HasValue was
                        ' checked first.
                        Dim datValue As Date? = tac.Data.Rows(0).Field(Of Date?)(TaxAlimony.Fields.AGREEMENTDATE)
                        If datValue.HasValue Then
                            Dim ntsSD1 As New Sections.NonBreakingTextSection(_report.PageType, RalnoRo.Reporting.Constants.AlignmentH.Left, RalnoRo.Reporting.Constants.AbstractBorderType.Border, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
                            ntsSD1.AddParagraph(CaptionHelper.GetScreenControlCaption(46643, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
                            ntsSD1.AddParagraph(CStr(tac.Data.Rows(0).Field(Of Date?)(TaxAlimony.Fields.AGREEMENTDATE).Value), True, Nothing, "{0:dd MMM yyyy}", False, True)
                            _report.AddSection(ntsSD1, RalnoRo.Reporting.Constants.SpacerType.Normal)
                        End If

                        ' Only the currency code is printed, not the key, and it comes from a
                        ' lookup that must return exactly one row.
                        Dim iFK_CurrencyID As Int32? = tac.Data.Rows(0).Field(Of Int32?)(TaxAlimony.Fields.CURRENCYID)
                        If iFK_CurrencyID.HasValue Then
                            Dim ntsC1 As New Sections.NonBreakingTextSection(_report.PageType, RalnoRo.Reporting.Constants.AlignmentH.Left, RalnoRo.Reporting.Constants.AbstractBorderType.Border, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
                            ntsC1.AddParagraph(CaptionHelper.GetScreenControlCaption(46646, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
                            Dim cC1 As CacheItem = RENNONOR.DataLayer.Currency.Get(tac.Data.Rows(0).Field(Of Int32?)(TaxAlimony.Fields.CURRENCYID), False, False, Nothing)
                            If Not cC1.Success Then Throw New CacheItemException(cC1, False, False)
                            If Not cC1.IsSingleRow Then Throw New CacheItemException(cC1, True, False)
                            ntsC1.AddParagraph(cC1.Data.Rows(0).Field(Of String)(Currency.Fields.CURRENCYCODE), True, Nothing, Nothing, False, False)
                            _report.AddSection(ntsC1, RalnoRo.Reporting.Constants.SpacerType.Normal)
                        End If

                        ' Amounts are passed as text along with the format pattern and True in the
                        ' fifth argument, the same pattern used for every amount in this file.
                        Dim decValue As Decimal? = tac.Data.Rows(0).Field(Of Decimal?)(TaxAlimony.Fields.ALIMONYAMT)
                        If decValue.HasValue Then
                            Dim ntsC2 As New Sections.NonBreakingTextSection(_report.PageType, RalnoRo.Reporting.Constants.AlignmentH.Left, RalnoRo.Reporting.Constants.AbstractBorderType.Border, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
                            ntsC2.AddParagraph(CaptionHelper.GetScreenControlCaption(46644, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
                            ntsC2.AddParagraph(CStr(tac.Data.Rows(0).Field(Of Decimal?)(TaxAlimony.Fields.ALIMONYAMT).Value), True, Nothing, "{0:###,0.00}", True, False)
                            _report.AddSection(ntsC2, RalnoRo.Reporting.Constants.SpacerType.Normal)
                        End If

                        ' decValue is reused for the prior-year amount, so it no longer holds the
                        ' amount tested above.
                        decValue = tac.Data.Rows(0).Field(Of Decimal?)(TaxAlimony.Fields.PRIORYEARALIMONYAMTUSD)
                        If decValue.HasValue Then
                            Dim ntsC3 As New Sections.NonBreakingTextSection(_report.PageType, RalnoRo.Reporting.Constants.AlignmentH.Left, RalnoRo.Reporting.Constants.AbstractBorderType.Border, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
                            ntsC3.AddParagraph(CaptionHelper.GetScreenControlCaption(49843, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
                            ntsC3.AddParagraph(CStr(tac.Data.Rows(0).Field(Of Decimal?)(TaxAlimony.Fields.PRIORYEARALIMONYAMTUSD).Value), True, Nothing, "{0:###,0.00}", True, False)
                            _report.AddSection(ntsC3, RalnoRo.Reporting.Constants.SpacerType.Normal)
                        End If

                        ' Only a null exchange-rate text is skipped. An empty string still adds a
                        ' blue section with a blank answer.
                        If tac.Data.Rows(0).Field(Of String)(TaxAlimony.Fields.EXCHANGERATETEXT) IsNot Nothing Then
                            Dim ntsST1 As New Sections.NonBreakingTextSection(_report.PageType, RalnoRo.Reporting.Constants.AlignmentH.Left, RalnoRo.Reporting.Constants.AbstractBorderType.Border, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
                            ' The exchange-rate caption and text and the converted amount below
                            ' are drawn in blue, the same colour as the notice that follows them.
                            ntsST1.AddParagraph(CaptionHelper.GetScreenControlCaption(47442, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Color.Blue, Nothing, False, False)
                            ntsST1.AddParagraph(tac.Data.Rows(0).Field(Of String)(TaxAlimony.Fields.EXCHANGERATETEXT), True, Color.Blue, Nothing, False, False)
                            _report.AddSection(ntsST1, RalnoRo.Reporting.Constants.SpacerType.Normal)
                        End If

                        ' The converted amount is tested straight on the field with no local
                        ' variable. A null value leaves out only this section.
                        If tac.Data.Rows(0).Field(Of Decimal?)(TaxAlimony.Fields.USDALIMONYAMT).HasValue Then
                            Dim ntsST1 As New Sections.NonBreakingTextSection(_report.PageType, RalnoRo.Reporting.Constants.AlignmentH.Left, RalnoRo.Reporting.Constants.AbstractBorderType.Border, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
                            ntsST1.AddParagraph(CaptionHelper.GetScreenControlCaption(47443, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Color.Blue, Nothing, False, False)
                            ntsST1.AddParagraph(CStr(tac.Data.Rows(0).Field(Of Decimal?)(TaxAlimony.Fields.USDALIMONYAMT).Value), True, Color.Blue, "{0:###,0.00}", True, False)
                            _report.AddSection(ntsST1, RalnoRo.Reporting.Constants.SpacerType.Normal)
                        End If

                        ' The notice is added for every record with a key, even when none of its
                        ' optional fields had values.
                        _report.AddTextSection("US$ conversions are made at the IRS standard exchange rate. Spot rates (e.g. for capital gains) will be reviewed as we process your tax return.", Nothing, RalnoRo.Reporting.Constants.AlignmentH.Left, RalnoRo.Reporting.Constants.AbstractBorderType.Border, False, False, Nothing, Color.Blue, Nothing, False, False, False, 0, Nothing, RalnoRo.Reporting.Constants.SpacerType.Normal)
                        _report.AddVerticalSpacerSection(1, Nothing, False)

                        ' GeneralHelpers.IsNotLast receives the current row and decides whether a
                        ' horizontal divider follows this record's block.
                        If GeneralHelpers.IsNotLast(dr) Then _report.AddVerticalLineSection()

                    End If
                Next
            End If

        End Sub
        ''' <summary>
        ''' Writes the health savings account distribution answers from a single stored row, or a
        ''' "No answers provided" line when none of the three fields has a value.
        ''' </summary>
        Private Sub TaxReturn_HSADistribution()

            ' A VB Boolean starts as False, so the flag is True only if one of the three branches
            ' below runs. If all three fields are null, it stays False and the placeholder text is
            ' written.
            Dim atLeastOneAnswer As Boolean

            ' Gated like the alimony part, but on question screen 112.
            Dim trqc As CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 112, Nothing)
            If Not trqc.Success Then Throw New CacheItemException(trqc, False, False)

            ' The header is written before the data row is fetched, so a lookup failure after this
            ' point leaves the header on _report.
            If Not trqc.IsEmpty Then
                _report.AddTextSection("Health Savings Account Distributions", Nothing, RalnoRo.Reporting.Constants.AlignmentH.Left, RalnoRo.Reporting.Constants.AbstractBorderType.Border, True, False, 10, Color.Black, Color.LightGray, False, False, False, 0, Nothing, RalnoRo.Reporting.Constants.SpacerType.Normal)
                Dim hsaDistributionItem As CacheItem = RENNONOR.DataLayer.TaxReturn_HSADistribution.Get(_taxReturnID, Nothing)
                If Not hsaDistributionItem.Success Then Throw New CacheItemException(hsaDistributionItem, False, False)
                ' Exactly one distribution row is required once the question screen has data. Zero
                ' rows or several rows throw instead of being treated as unanswered.
                If Not hsaDistributionItem.IsSingleRow Then Throw New CacheItemException(hsaDistributionItem, True, False)

                ' The yes/no answer is stored as a key and printed as the YNAnswer name from a
                ' separate lookup.
                Dim iFK_HSADistributionYnAnswerID As Int32? = hsaDistributionItem.Data.Rows(0).Field(Of Int32?)(DAL.Silos.TaxReturn_HSADistribution.Fields.HSADISTRIBUTIONYNANSWERID)
                If iFK_HSADistributionYnAnswerID.HasValue Then
                    Dim ntsC1 As New Sections.NonBreakingTextSection(_report.PageType, RalnoRo.Reporting.Constants.AlignmentH.Left, RalnoRo.Reporting.Constants.AbstractBorderType.Border, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
                    atLeastOneAnswer = True
                    ntsC1.AddParagraph(CaptionHelper.GetScreenControlCaption(46297, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
                    ' False is passed first here, before the key, unlike the other lookups in this
                    ' file, which take the key first.
                    Dim cYN1 As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, hsaDistributionItem.Data.Rows(0).Field(Of Int32?)(DAL.Silos.TaxReturn_HSADistribution.Fields.HSADISTRIBUTIONYNANSWERID), False, Nothing)
                    If Not cYN1.Success Then Throw New CacheItemException(cYN1, False, False)
                    If Not cYN1.IsSingleRow Then Throw New CacheItemException(cYN1, True, False)
                    ntsC1.AddParagraph(cYN1.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)
                    _report.AddSection(ntsC1, RalnoRo.Reporting.Constants.SpacerType.Normal)
                End If

                ' The two expense amounts share dDec1; each is tested for null and then read again
                ' from the row for display.
                Dim dDec1 As Decimal? = hsaDistributionItem.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxReturn_HSADistribution.Fields.HSADISTRIBUTIONEXPENSEAMT)
                If dDec1.HasValue Then
                    Dim ntsC2 As New Sections.NonBreakingTextSection(_report.PageType, RalnoRo.Reporting.Constants.AlignmentH.Left, RalnoRo.Reporting.Constants.AbstractBorderType.Border, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
                    atLeastOneAnswer = True
                    ntsC2.AddParagraph(CaptionHelper.GetScreenControlCaption(46296, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
                    ntsC2.AddParagraph(CStr(hsaDistributionItem.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxReturn_HSADistribution.Fields.HSADISTRIBUTIONEXPENSEAMT).Value), True, Nothing, "{0:###,0.00}", True, False)
                    _report.AddSection(ntsC2, RalnoRo.Reporting.Constants.SpacerType.Normal)
                End If

                dDec1 = hsaDistributionItem.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxReturn_HSADistribution.Fields.HSADISTRIBUTIONPRIORYEAREXPENSEAMT)
                If dDec1.HasValue Then
                    Dim ntsC3 As New Sections.NonBreakingTextSection(_report.PageType, RalnoRo.Reporting.Constants.AlignmentH.Left, RalnoRo.Reporting.Constants.AbstractBorderType.Border, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
                    atLeastOneAnswer = True
                    ntsC3.AddParagraph(CaptionHelper.GetScreenControlCaption(49844, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
                    ntsC3.AddParagraph(CStr(hsaDistributionItem.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxReturn_HSADistribution.Fields.HSADISTRIBUTIONPRIORYEAREXPENSEAMT).Value), True, Nothing, "{0:###,0.00}", True, False)
                    _report.AddSection(ntsC3, RalnoRo.Reporting.Constants.SpacerType.Normal)
                End If

                ' Example: if the yes/no key, the expense amount and the prior-year expense are
                ' all null, no answer section is added and this single line appears under the
                ' header instead.
                If Not atLeastOneAnswer Then
                    _report.AddTextSection("No answers provided", Nothing, RalnoRo.Reporting.Constants.AlignmentH.Left, RalnoRo.Reporting.Constants.AbstractBorderType.Border, False, False, Nothing, Nothing, Nothing, False, False, False, 0, Nothing, RalnoRo.Reporting.Constants.SpacerType.Normal)
                End If

                ' The spacer is added whether or not answers were found, so the next part always
                ' starts one spacer below.
                _report.AddVerticalSpacerSection(1, Nothing, False)

            End If
        End Sub
        ''' <summary>
        ''' Adds only a centered group title. The sections under it come from whatever runs after
        ''' this method.
        ''' </summary>
        Private Sub AdjustmentsDeductionsGroupSection()

            ' Question sets are looked up by return with group 3 and the two flags passed as they
            ' stand. Any row found is enough to show the title.
            Dim trsc As CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionSet.Get(Nothing, _taxReturnID, False, True, 3, Nothing)
            If Not trsc.Success Then Throw New CacheItemException(trsc, False, False)

            If Not trsc.IsEmpty Then
                ' Unlike the bordered, left-aligned headers above, this title is centered and
                ' passes 1000 and 30 along with two True flags, keeping it apart from the
                ' per-topic headers.
                _report.AddTextSection("Adjustments & Deductions", 1000, RalnoRo.Reporting.Constants.AlignmentH.Center, RalnoRo.Reporting.Constants.AbstractBorderType.Border, True, False, 30, Nothing, Nothing, False, True, True, 0, Nothing, RalnoRo.Reporting.Constants.SpacerType.Normal)

            End If

        End Sub
    End Class

End Namespace
