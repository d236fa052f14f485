' Renders the US Property part of a tax return report as one piece of the partial Report class.
' TaxReturn_USProperty first checks that screen section 39 has question-screen data for the
' return. If it does, it loads the single US property row and, for each answered field in a fixed
' order, adds a non-breaking section. Each section holds the workflow caption of a screen control
' followed by the answer. Yes/no fields are turned into display names through a YNAnswer lookup,
' while text and number fields are printed directly. The method only reads class fields such as
' _report, _taxReturnID and the caption context values, so they must be set before it runs.
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.SNRS
Imports TELRAREL.Common.Classes.DataSubmission
Imports TELRAREL.Common.Classes
Imports TELRAREL.Common.Constants
Imports TELRAREL.Common.Structures

Namespace Reports.DataSubmission.Template
Partial Public Class Report
    Implements RalnoRo.Reporting.Interfaces.IReport
#Region " Member Variables "

#End Region


    ''' <summary>
    ''' Appends the US Property block to _report. Any failed data-layer call throws a
    ''' CacheItemException, so a partly built block is left in the report. An empty question-screen
    ''' result adds nothing at all: no heading, no fallback text and no spacer.
    ''' </summary>
    Private Sub TaxReturn_USProperty()

        ' The question-screen lookup only decides whether the block appears at all. Its rows are
        ' not read afterwards.
        Dim _result As DAL.Framework.CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(nTaxReturnID:=_taxReturnID,
                                                                                             nScreenSectionID:=39)

        ' A failed call and an empty result are treated differently here. Failure throws, while
        ' emptiness is checked separately below and silently skips the block.
        If Not _result.Success Then
            Throw New CacheItemException(_result)
        Else
            If Not _result.IsEmpty Then
                ' Adds the block heading before the data row is fetched. If the fetch below then
                ' throws, the heading is already in the report.
                _report.AddTextSection("US Property", , , , True, False, 10.0R, System.Drawing.Color.Black, System.Drawing.Color.LightGray)

                Dim _data As DAL.Framework.CacheItem = RENNONOR.DataLayer.TaxReturn_USProperty.Get(nTaxReturnID:=_taxReturnID)

                If Not _data.Success Then
                    Throw New CacheItemException(_data)
                Else
                    ' Exactly one property row is required. Zero rows and more than one row both
                    ' throw with bMissingData set, so every block below can safely read Rows(0).
                    If Not _data.IsSingleRow Then
                        Throw New CacheItemException(_data, bMissingData:=True)
                    Else
                        ' Set by each block that writes a section. It stays False only when every
                        ' field checked below is null, which triggers the "No answers provided"
                        ' line at the end.
                        Dim _exist As Boolean = False

                        ' Null means the question was left unanswered, and the block is skipped.
                        ' Any stored ID, including one the lookup cannot find, goes on to the
                        ' lookup and may throw.
                        Dim _USPropertyYNAnswerID As System.Nullable(Of Integer) = _data.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_USProperty.Fields.USPROPERTYYNANSWERID)
                        If Not _USPropertyYNAnswerID Is Nothing Then
                            ' A non-breaking section keeps the caption and its answer together.
                            ' Each block builds its own section, so every answered field becomes a
                            ' separate section in the report.
                            Dim _section36918 As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)
                            _exist = True
                            ' The caption text depends on client, return type, tax year, spouse
                            ' inclusion and workflow type. The same field can therefore read
                            ' differently between returns. The trailing False here and the True on
                            ' the answer paragraph follow the same pattern in every block.
                            _section36918.AddParagraph(CaptionHelper.GetScreenControlCaption(nScreenControlID:=36918,
                                                                                             nClientID:=_clientID,
                                                                                             nTaxReturnTypeID:=_taxReturnTypeID,
                                                                                             nTaxYear:=_taxYear,
                                                                                             bIncludeSpouse:=_inclSpouse_IsYes,
                                                                                             nWorkflowTypeID:=_workflowTypeID,
                                                                                             bUseWorkflowCaptions:=True), False)

                            ' The answer ID is read again from the row rather than from
                            ' _USPropertyYNAnswerID. Both hold the same non-null value at this
                            ' point. bTranslate is passed as False to this lookup.
                            Dim _answer As DAL.Framework.CacheItem = RENNONOR.DataLayer.YNAnswer.Get(bTranslate:=False, vYNAnswerID:=_data.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_USProperty.Fields.USPROPERTYYNANSWERID))
                            If Not _answer.Success Then
                                Throw New CacheItemException(_answer)
                            Else
                                ' The yes/no ID must resolve to exactly one answer row. An ID that
                                ' matches nothing throws rather than printing a blank answer.
                                If Not _answer.IsSingleRow Then
                                    Throw New CacheItemException(_answer, bMissingData:=True)
                                Else

                                    _section36918.AddParagraph(_answer.Data.Rows(0).Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True)

                                End If
                            End If
                            ' The section is added only after both paragraphs succeed. If the
                            ' answer lookup throws, this caption never reaches the report.
                            _report.AddSection(_section36918)
                        End If

                        ' The blocks run in this fixed order, which sets the order of the sections
                        ' in the report. Reordering these blocks reorders the output.
                        Dim _EnergySavingYNAnswerID As System.Nullable(Of Integer) = _data.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_USProperty.Fields.USPROPERTYENERGYSAVINGYNANSWERID)
                        If Not _EnergySavingYNAnswerID Is Nothing Then
                            Dim _section36914 As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)
                            _exist = True
                            _section36914.AddParagraph(CaptionHelper.GetScreenControlCaption(nScreenControlID:=36914,
                                                                                             nClientID:=_clientID,
                                                                                             nTaxReturnTypeID:=_taxReturnTypeID,
                                                                                             nTaxYear:=_taxYear,
                                                                                             bIncludeSpouse:=_inclSpouse_IsYes,
                                                                                             nWorkflowTypeID:=_workflowTypeID,
                                                                                             bUseWorkflowCaptions:=True), False)


                            ' Same lookup pattern as the first yes/no field, now for the
                            ' energy-saving answer ID.
                            Dim _answer As DAL.Framework.CacheItem = RENNONOR.DataLayer.YNAnswer.Get(bTranslate:=False, vYNAnswerID:=_data.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_USProperty.Fields.USPROPERTYENERGYSAVINGYNANSWERID))
                            If Not _answer.Success Then
                                Throw New CacheItemException(_answer)
                            Else
                                If Not _answer.IsSingleRow Then
                                    Throw New CacheItemException(_answer, bMissingData:=True)
                                Else

                                    _section36914.AddParagraph(_answer.Data.Rows(0).Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True)

                                End If
                            End If
                            _report.AddSection(_section36914)

                        End If

                        ' The free text has no ID to resolve, so it is printed as stored. Only a
                        ' null value skips this block.
                        If Not _data.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_USProperty.Fields.USPROPERTYENERGYSAVINGTEXT) Is Nothing Then
                            Dim _section36913 As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)
                            _exist = True

                            _section36913.AddParagraph(CaptionHelper.GetScreenControlCaption(nScreenControlID:=36913,
                                                                                             nClientID:=_clientID,
                                                                                             nTaxReturnTypeID:=_taxReturnTypeID,
                                                                                             nTaxYear:=_taxYear,
                                                                                             bIncludeSpouse:=_inclSpouse_IsYes,
                                                                                             nWorkflowTypeID:=_workflowTypeID,
                                                                                             bUseWorkflowCaptions:=True), False)

                            ' The stored text is written as the answer paragraph without any
                            ' lookup or formatting.
                            _section36913.AddParagraph(_data.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_USProperty.Fields.USPROPERTYENERGYSAVINGTEXT), True)

                            _report.AddSection(_section36913)
                        End If


                        ' Third yes/no field, handled with the same null check, caption and lookup
                        ' pattern as the two above.
                        Dim _FTBYNAnswerID As System.Nullable(Of Integer) = _data.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_USProperty.Fields.USPROPERTYFTBYNANSWERID)
                        If Not _FTBYNAnswerID Is Nothing Then
                            Dim _section36915 As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)
                            _exist = True
                            _section36915.AddParagraph(CaptionHelper.GetScreenControlCaption(nScreenControlID:=36915,
                                                                                             nClientID:=_clientID,
                                                                                             nTaxReturnTypeID:=_taxReturnTypeID,
                                                                                             nTaxYear:=_taxYear,
                                                                                             bIncludeSpouse:=_inclSpouse_IsYes,
                                                                                             nWorkflowTypeID:=_workflowTypeID,
                                                                                             bUseWorkflowCaptions:=True), False)


                            ' Lookup for the third yes/no answer. A missing or duplicate answer
                            ' row throws, as in the other blocks.
                            Dim _answer As DAL.Framework.CacheItem = RENNONOR.DataLayer.YNAnswer.Get(bTranslate:=False, vYNAnswerID:=_data.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_USProperty.Fields.USPROPERTYFTBYNANSWERID))
                            If Not _answer.Success Then
                                Throw New CacheItemException(_answer)
                            Else
                                If Not _answer.IsSingleRow Then
                                    Throw New CacheItemException(_answer, bMissingData:=True)
                                Else

                                    _section36915.AddParagraph(_answer.Data.Rows(0).Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True)

                                End If
                            End If
                            _report.AddSection(_section36915)
                        End If


                        ' Purchase year and month are separate nullable fields with separate
                        ' blocks. Either one can appear without the other.
                        Dim _PurchaseYear As System.Nullable(Of Integer) = _data.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_USProperty.Fields.USPROPERTYPURCHASEYEAR)
                        If Not _PurchaseYear Is Nothing Then
                            Dim _section36917 As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)
                            _exist = True
                            _section36917.AddParagraph(CaptionHelper.GetScreenControlCaption(nScreenControlID:=36917,
                                                                                             nClientID:=_clientID,
                                                                                             nTaxReturnTypeID:=_taxReturnTypeID,
                                                                                             nTaxYear:=_taxYear,
                                                                                             bIncludeSpouse:=_inclSpouse_IsYes,
                                                                                             nWorkflowTypeID:=_workflowTypeID,
                                                                                             bUseWorkflowCaptions:=True), False)

                            ' Value is safe to read because the null check above passed. CStr
                            ' prints the plain integer; for example, a stored 2015 appears as
                            ' "2015".
                            _section36917.AddParagraph(CStr(_data.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_USProperty.Fields.USPROPERTYPURCHASEYEAR).Value), True)
                            _report.AddSection(_section36917)
                        End If

                        ' Checked independently of the year. A month with no year still produces a
                        ' section, placed after where the year section would be.
                        Dim _purchaseMonth As System.Nullable(Of Integer) = _data.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_USProperty.Fields.USPROPERTYPURCHASEMONTH)
                        If Not _purchaseMonth Is Nothing Then
                            Dim _section36916 As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)
                            _exist = True
                            _section36916.AddParagraph(CaptionHelper.GetScreenControlCaption(nScreenControlID:=36916,
                                                                                             nClientID:=_clientID,
                                                                                             nTaxReturnTypeID:=_taxReturnTypeID,
                                                                                             nTaxYear:=_taxYear,
                                                                                             bIncludeSpouse:=_inclSpouse_IsYes,
                                                                                             nWorkflowTypeID:=_workflowTypeID,
                                                                                             bUseWorkflowCaptions:=True), False)

                            ' Printed as the raw number, not a month name. A stored 6 appears as
                            ' "6", with no padding or name lookup.
                            _section36916.AddParagraph(CStr(_data.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_USProperty.Fields.USPROPERTYPURCHASEMONTH).Value), True)

                            _report.AddSection(_section36916)
                        End If

                        ' Reached only when all six fields were null. This adds one fallback line
                        ' under the heading so the block is never empty.
                        If Not _exist Then
                            _report.AddTextSection(sText:="No answers provided")
                        End If

                        ' A spacer closes the block whenever the property row was read, whether or
                        ' not any answers were found.
                        _report.AddVerticalSpacerSection()
                    End If
                End If
            End If
        End If

    End Sub

End Class
End Namespace
