' Adds the self-employment part of a tax return to the report: a bookmarked heading when question
' set 13 has data, then a US self-employment income subsection when question screen 20 has data.
' Both methods append to the shared _report using the return identified by _taxReturnID. A
' data-layer lookup that fails, or that should return a single row but doesn't, throws
' CacheItemException and so stops the report.
Imports System.Drawing
Imports RalnoRo.Reporting.Constants

Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Tables.TableCollection
Imports TELRAREL.Common.Tables

Namespace Reports.DataSubmission.Template

Partial Public Class Report
    Implements RalnoRo.Reporting.Interfaces.IReport


#Region " Private Members "

    ''' <summary>
    ''' Writes the bookmark and heading only when question set 13 returns rows; an empty result
    ''' writes nothing.
    ''' </summary>
    Private Sub SelfEmploymentSection()
        Dim card = RENNONOR.DataLayer.TaxReturn_QuestionSet.Get(13, _taxReturnID)
        If Not card.Success Then Throw New CacheItemException(card)

        If Not card.IsEmpty Then
            _report.AddBookmarkSection("Self-Employment")

            Dim sectionName = "Self-Employment"
            _report.AddTextSection(sectionName, , , , True, , 13, Color.Black, Color.DarkGray)
        End If
    End Sub

    Private Sub TaxReturn_USSelfEmployment()
        ' Screen 20 gates the whole subsection: when it is empty, neither the heading nor the "No
        ' answers provided" line is written.
        Dim screenCard = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(, _taxReturnID, 20)
        If Not screenCard.Success Then Throw New CacheItemException(screenCard)
        If screenCard.IsEmpty Then Exit Sub

        _report.AddTextSection("US Self-Employment Income", , , , True, , 10, Color.Black, Color.LightGray)

        Dim card = RENNONOR.DataLayer.TaxReturn_USSelfEmployment.Get(_taxReturnID)
        If Not card.Success Then Throw New CacheItemException(card)
        ' Exactly one row is required, so the Rows(0) reads below always have a row to read.
        If Not card.IsSingleRow Then Throw New CacheItemException(card, True)

        ' Stays False when the yes/no answer ID is null, which leads to the placeholder text
        ' below.
        Dim answered As Boolean = False

        Dim ynAnswerID = card.Data.Rows(0).Field(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_USSelfEmployment.Fields.USSELFEMPLOYMENTYNANSWERID)
        If ynAnswerID.HasValue Then
            ' The caption and the looked-up answer name go into one section, which is added to the
            ' report after both paragraphs are in place.
            Dim section As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, , , False, False, , , , False, False)
            answered = True

            section.AddParagraph(CaptionHelper.GetScreenControlCaption(36835, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), , , , False)

            'get the value answer details
            Dim ynAnswerCard = RENNONOR.DataLayer.YNAnswer.Get(False, card.Data.Rows(0).Field(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_USSelfEmployment.Fields.USSELFEMPLOYMENTYNANSWERID))
            If Not ynAnswerCard.Success Then Throw New CacheItemException(ynAnswerCard)
            If Not ynAnswerCard.IsSingleRow Then Throw New CacheItemException(ynAnswerCard, True)
            section.AddParagraph(ynAnswerCard.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True, , , False)

            _report.AddSection(section)
        End If

        If Not answered Then
            _report.AddTextSection("No answers provided", , , , False, False, , , , False, False)
        End If

        ' The spacer is added whether or not an answer was found.
        _report.AddVerticalSpacerSection(1)
    End Sub

#End Region

End Class

End Namespace
