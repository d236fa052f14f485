' Builds the PFIC part of the data-submission report for the return in _taxReturnID, writing every
' piece into the shared _report builder. One method adds a bookmark and heading, but only when
' question set 60 has answers for this return. The other works only when question-screen set 111
' has answers. It then adds a heading and two captions, followed by one boxed question-and-answer
' block for each of three nullable answer-ID fields on the return's single PFIC row. Each block's
' answer text is looked up by its ID, and any failed or unexpected lookup throws
' CacheItemException. Both methods read class fields such as _report, _clientID and _taxYear,
' which must already be set.
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Structures
Imports RalnoRo.Reporting.Sections
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Extensions
Imports System.Drawing

Namespace Reports.DataSubmission.Template

    Partial Public Class Report

#Region "Passive Foreign Investment Companies"

        Private Sub PFICRequirementsSection()
            Dim getQuestion_AnswersResult As CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionSet.Get(60, _taxReturnID)

            ' A failed lookup throws, while a successful but empty result simply adds nothing to
            ' the report.
            If Not getQuestion_AnswersResult.Success Then
                Throw New TELRAREL.Common.Structures.CacheItemException(getQuestion_AnswersResult)
            End If

            If Not getQuestion_AnswersResult.IsEmpty Then

                ' The bookmark is added first, so it sits just before the heading in the section
                ' sequence.
                _report.AddBookmarkSection("PFIC Requirements")
                _report.AddTextSection("PFIC Requirements", Nothing, AlignmentH.Center, AbstractBorderType.Rounded, True, False, 13, Color.Black,
                                            Color.DarkGray)
            End If

        End Sub

        Private Sub TaxReturn_PFIC()
            ' Starts False, and each of the three answer blocks below sets it True; if it is still
            ' False at the end, a placeholder line is added instead.
            Dim bolAnswered As Boolean
            Dim getQuestionAnswers As CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(taxreturnid:=_taxReturnID, scrQuestionSetID:=111)

            If Not getQuestionAnswers.Success Then
                Throw New CacheItemException(getQuestionAnswers)
            ElseIf Not getQuestionAnswers.IsEmpty Then
                _report.AddTextSection("Passive Foreign Investment Companies", Nothing,
                                       AlignmentH.Center, AbstractBorderType.Rounded,
                                       True, False, 10,
                                       Color.Black, Color.LightGray)

                Dim getTaxReturn_PFICResult As CacheItem = RENNONOR.DataLayer.TaxReturn_PFIC.Get(taxreturnid:=_taxReturnID)

                If Not getTaxReturn_PFICResult.Success Then
                    Throw New CacheItemException(getTaxReturn_PFICResult)
                ElseIf Not getTaxReturn_PFICResult.IsSingleRow Then
                    Throw New CacheItemException(getTaxReturn_PFICResult, True)
                End If

                ' Both captions are resolved by view-cell ID through CaptionHelper, using the
                ' return's client, type, year, spouse flag and workflow.
                _report.AddTextSection(CaptionHelper.GetViewCellCaption(InterviewScreenDataViewCellId:=46065, ClientID:=_clientID, TaxReturnTypeID:=_taxReturnTypeID, TaxYear:=_taxYear, InclSpouse_IsYes:=_inclSpouse_IsYes, WorkflowTypeID:=_workflowTypeID, IsReportItem:=True),
                                       Nothing, AlignmentH.Center, AbstractBorderType.Rounded, False, False, 10, Nothing, Nothing, True)

                _report.AddTextSection(CaptionHelper.GetViewCellCaption(InterviewScreenDataViewCellId:=46066, ClientID:=_clientID, TaxReturnTypeID:=_taxReturnTypeID, TaxYear:=_taxYear, InclSpouse_IsYes:=_inclSpouse_IsYes, WorkflowTypeID:=_workflowTypeID, IsReportItem:=True),
                                       Nothing, AlignmentH.Center, AbstractBorderType.Rounded, False, False, 10, Nothing, Nothing, True)

                ' A null ID means this question was not answered, so its block is skipped
                ' entirely.
                Dim PFICYNANSWERID As Int32? = getTaxReturn_PFICResult.Data.Rows(0).Field(Of Int32?)(DAL.Silos.TaxReturn_PFIC.Fields.PFICYNANSWERID)

                If PFICYNANSWERID.HasValue Then

                    Dim textSection As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.Rounded)
                    With textSection
                        bolAnswered = True
                        .AddParagraph(CaptionHelper.GetScreenControlCaption(questionId:=47613, ClientID:=_clientID, TaxReturnTypeID:=_taxReturnTypeID, TaxYear:=_taxYear, InclSpouse_IsYes:=_inclSpouse_IsYes, WorkflowTypeID:=_workflowTypeID, IsReportItem:=True))
                        ' The field is read again here rather than reusing PFICYNANSWERID; it
                        ' yields the same value. The ID must match exactly one YNAnswer row.
                        Dim getYNAnswerResult As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, getTaxReturn_PFICResult.Data.Rows(0).Field(Of Int32?)(DAL.Silos.TaxReturn_PFIC.Fields.PFICYNANSWERID), False)
                        If Not getYNAnswerResult.Success Then
                            Throw New CacheItemException(getYNAnswerResult)
                        ElseIf Not getYNAnswerResult.IsSingleRow Then
                            Throw New CacheItemException(getYNAnswerResult, True)
                        End If

                        ' The answer name is printed bold beneath its question caption.
                        .AddParagraph(getYNAnswerResult.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True)
                        ' Each answered block is followed by a narrow spacer.
                        _report.AddSection(textSection, SpacerType.Narrow)
                    End With

                End If

                ' The three blocks always appear in this fixed order: the PFICYNANSWERID block,
                ' then criteria, then statement, whichever of them are present.
                Dim PFICCRITERIAYNANSWERID As Int32? = getTaxReturn_PFICResult.Data.Rows(0).Field(Of Int32?)(DAL.Silos.TaxReturn_PFIC.Fields.PFICCRITERIAYNANSWERID)

                If PFICCRITERIAYNANSWERID.HasValue Then

                    Dim textSection As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.Rounded)
                    With textSection
                        bolAnswered = True
                        ' Unlike the first block, both the caption and the answer here are shown
                        ' in blue and the caption is not bold.
                        .AddParagraph(CaptionHelper.GetScreenControlCaption(questionId:=47696, ClientID:=_clientID, TaxReturnTypeID:=_taxReturnTypeID, TaxYear:=_taxYear, InclSpouse_IsYes:=_inclSpouse_IsYes, WorkflowTypeID:=_workflowTypeID, IsReportItem:=True), boldItem:=False, itemColor:=Color.Blue)
                        Dim getYNAnswerResult As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, getTaxReturn_PFICResult.Data.Rows(0).Field(Of Int32?)(DAL.Silos.TaxReturn_PFIC.Fields.PFICCRITERIAYNANSWERID), False)
                        If Not getYNAnswerResult.Success Then
                            Throw New CacheItemException(getYNAnswerResult)
                        ElseIf Not getYNAnswerResult.IsSingleRow Then
                            Throw New CacheItemException(getYNAnswerResult, True)
                        End If

                        .AddParagraph(getYNAnswerResult.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True, itemColor:=Color.Blue)
                        _report.AddSection(textSection, SpacerType.Narrow)
                    End With

                End If

                ' This block follows the same pattern as the criteria block, again in blue.
                Dim PFICSTATEMENTYNANSWERID As Int32? = getTaxReturn_PFICResult.Data.Rows(0).Field(Of Int32?)(DAL.Silos.TaxReturn_PFIC.Fields.PFICSTATEMENTYNANSWERID)

                If PFICSTATEMENTYNANSWERID.HasValue Then

                    Dim textSection As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.Rounded)
                    With textSection
                        bolAnswered = True
                        .AddParagraph(CaptionHelper.GetScreenControlCaption(questionId:=47697, ClientID:=_clientID, TaxReturnTypeID:=_taxReturnTypeID, TaxYear:=_taxYear, InclSpouse_IsYes:=_inclSpouse_IsYes, WorkflowTypeID:=_workflowTypeID, IsReportItem:=True), boldItem:=False, itemColor:=Color.Blue)
                        Dim getYNAnswerResult As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, getTaxReturn_PFICResult.Data.Rows(0).Field(Of Int32?)(DAL.Silos.TaxReturn_PFIC.Fields.PFICSTATEMENTYNANSWERID), False)

                        If Not getYNAnswerResult.Success Then
                            Throw New CacheItemException(getYNAnswerResult)
                        ElseIf Not getYNAnswerResult.IsSingleRow Then
                            Throw New CacheItemException(getYNAnswerResult, True)
                        End If

                        .AddParagraph(getYNAnswerResult.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True, itemColor:=Color.Blue)
                        _report.AddSection(textSection, SpacerType.Narrow)
                    End With

                End If

                ' For example, if all three IDs are null, nothing was added above, and this single
                ' centered line stands in for the answers.
                If Not bolAnswered Then
                    _report.AddTextSection("No answers provided", Nothing, AlignmentH.Center, AbstractBorderType.Rounded, Nothing)
                End If

                ' A one-unit spacer closes the subsection; it is reached only when the screen had
                ' answers.
                _report.AddVerticalSpacerSection(1)
            End If

        End Sub

#End Region

    End Class

End Namespace
