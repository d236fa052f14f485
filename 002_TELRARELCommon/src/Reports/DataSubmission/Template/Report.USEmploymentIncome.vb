' Adds the US employment part of a tax return's data-submission report. The section is written
' only when the question-screen lookup for this return has data. It then reads one
' employment-income row and handles three nullable yes/no answer ids the same way: it adds the
' question caption, looks up the answer's display name and adds both as one section. The method
' writes to `_report` and builds its captions from the client, return-type, year, spouse and
' workflow fields of the partial `Report` class. A "No answers provided" line is added when all
' three answers are null, and the part always ends with a spacer.
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports System.Drawing
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.Structures

Namespace Reports.DataSubmission.Template
    Partial Public Class Report
        Implements IReport


        Private Sub TaxReturn_USEmploymentIncome()
            ' The result of this lookup controls the whole section. A failed lookup throws, and an
            ' empty one leaves the report without any US Employment output, including the header.
            Dim cpMainQS = DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 78)
            Dim bAtLeastOneParagraphWritten As Boolean = False

            'Throw if fail
            If Not cpMainQS.Success Then Throw New CacheItemException(cpMainQS)

            If Not cpMainQS.IsEmpty Then

                _report.AddTextSection("US Employment", , , , True, False, 10, Color.Black, Color.LightGray)

                ' The employment-income data must come back as exactly one row. Anything else
                ' throws, so every later `Rows(0)` read can rely on that row.
                Dim CpMain = DataLayer.TaxReturn_USEmploymentIncome.Get(_taxReturnID)

                'Throw if fail
                If Not CpMain.Success Then Throw New CacheItemException(CpMain)

                'Throw if !singlerow
                If Not CpMain.IsSingleRow Then Throw New CacheItemException(CpMain, True)


                ' This heading is written even when the answer below it is null, so it can appear
                ' with nothing under it.
                _report.AddTextSection(Helpers.CaptionHelper.GetViewCellCaption(34296, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), , , , , , 10, , , True)

                ' A null id skips the whole block, so no caption or answer is written and
                ' `bAtLeastOneParagraphWritten` keeps its current value.
                Dim cptaxreturnAns = CpMain.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_USEmploymentIncome.Fields.USEMPLOYMENTYNANSWERID)
                If cptaxreturnAns.HasValue Then

                    ' The question caption and its answer go into one section, and that section is
                    ' added to the report in one step.
                    Dim tmpSection As NonBreakingTextSection = New NonBreakingTextSection(_report.PageType)
                    bAtLeastOneParagraphWritten = True

                    tmpSection.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(36777, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False, Nothing, Nothing, False, False)

                    ' The answer id is read from the row again instead of reusing
                    ' `cptaxreturnAns`. The `YNAnswer` lookup turns the id into its display name
                    ' and must return exactly one row, otherwise it throws.
                    Dim cpansnames = DataLayer.YNAnswer.Get(False, CpMain.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_USEmploymentIncome.Fields.USEMPLOYMENTYNANSWERID), False)

                    'Throw if fail
                    If Not cpansnames.Success Then Throw New CacheItemException(cpansnames)

                    'Throw if !singlerow
                    If Not cpansnames.IsSingleRow Then Throw New CacheItemException(cpansnames, True)

                    tmpSection.AddParagraph(cpansnames.Data.Rows(0).Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)

                    _report.AddSection(tmpSection)
                End If

                ' This second heading, like the first, is written whether or not the answers after
                ' it are present.
                _report.AddTextSection(Helpers.CaptionHelper.GetViewCellCaption(33841, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), , , , , , 10, , , True)

                Dim cptaxreturnAns3 = CpMain.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_USEmploymentIncome.Fields.USEMPLOYMENTSTOCKOPTIONYNANSWERID)
                If cptaxreturnAns3.HasValue Then

                    Dim tmpSection As NonBreakingTextSection = New NonBreakingTextSection(_report.PageType)
                    bAtLeastOneParagraphWritten = True

                    tmpSection.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(44561, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False, Nothing, Nothing, False, False)

                    Dim cpansnames = DataLayer.YNAnswer.Get(False, CpMain.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_USEmploymentIncome.Fields.USEMPLOYMENTSTOCKOPTIONYNANSWERID), False)

                    'Throw if fail
                    If Not cpansnames.Success Then Throw New CacheItemException(cpansnames)

                    'Throw if !singlerow
                    If Not cpansnames.IsSingleRow Then Throw New CacheItemException(cpansnames, True)

                    tmpSection.AddParagraph(cpansnames.Data.Rows(0).Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)

                    _report.AddSection(tmpSection)
                End If

                ' This third answer has no heading of its own, so its block appears under the
                ' heading added just before the second answer.
                Dim cptaxreturnAns4 = CpMain.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_USEmploymentIncome.Fields.USEMPLOYMENTSTOCKOPTIONFILEYNANSWERID)
                If cptaxreturnAns4.HasValue Then

                    Dim tmpSection As NonBreakingTextSection = New NonBreakingTextSection(_report.PageType)
                    bAtLeastOneParagraphWritten = True

                    tmpSection.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(49754, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False, Nothing, Nothing, False, False)

                    Dim cpansnames = DataLayer.YNAnswer.Get(False, CpMain.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_USEmploymentIncome.Fields.USEMPLOYMENTSTOCKOPTIONFILEYNANSWERID), False)

                    'Throw if fail
                    If Not cpansnames.Success Then Throw New CacheItemException(cpansnames)

                    'Throw if !singlerow
                    If Not cpansnames.IsSingleRow Then Throw New CacheItemException(cpansnames, True)

                    tmpSection.AddParagraph(cpansnames.Data.Rows(0).Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)

                    _report.AddSection(tmpSection)
                End If

                ' For example, if all three answer ids are null, the report shows both headings
                ' and then this single line.
                If bAtLeastOneParagraphWritten = False Then
                    _report.AddTextSection("No answers provided")
                End If


                ' The spacer is added only inside the non-empty branch, so it separates this part
                ' from whatever follows only when the part was written.
                _report.AddVerticalSpacerSection(1)

            End If

        End Sub

    End Class

End Namespace
