' Builds two blocks of a data-submission report, one for the foreign earned income exclusion and
' one for bona fide residence, by reading saved answers for the current tax return and appending
' text sections to the shared _report. Each routine first checks a question-screen lookup for the
' return, then loads a single detail row, and for every non-null answer column emits a caption
' paragraph followed by its value. Both rely on class state set elsewhere: _taxReturnID,
' _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID and _report.
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports System.Drawing

Namespace Reports.DataSubmission.Template
    Partial Public Class Report
        Implements IReport

#Region "Fields"

#End Region

        ''' <summary>
        ''' Appends the FEIE block for the taxpayer and spouse. If the question-screen lookup
        ''' returns no rows, nothing at all is added to the report.
        ''' </summary>
        Private Sub TaxReturn_FEIE()

            Dim result As DAL.Framework.CacheItem

            'does the TaxReturn_FEIE have a row? 
            result = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 7)
            ' A failed lookup stops the whole report build by throwing. An empty but successful
            ' lookup is the normal way this block gets skipped.
            If Not result.Success Then Throw New CacheItemException(result)
            If Not result.IsEmpty Then

                _report.AddTextSection("Foreign Earned Income Exclusion", , , , True, False, 10, Color.Black, Color.LightGray)

                ' This starts as False in VB and is set to True by any field that produces a
                ' section, so it records whether at least one answer was printed.
                Dim okToReport As Boolean

                Dim FEIEYNANSWERID As Integer?

                result = RENNONOR.DataLayer.TaxReturn_FEIE.Get(_taxReturnID)
                If Not result.Success Then Throw New CacheItemException(result)
                ' The detail read must return exactly one row. Zero or several rows throw, because
                ' every field below is taken from Rows(0).
                If Not result.IsSingleRow Then Throw New CacheItemException(result, True)

                ' Field(Of Integer?) turns a DBNull column into Nothing, which is how an
                ' unanswered question is detected and skipped.
                FEIEYNANSWERID = result.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_FEIE.Fields.FEIEYNANSWERID)
                If FEIEYNANSWERID IsNot Nothing Then
                    ' Each caption and answer pair goes into its own non-breaking section, so the
                    ' question and its answer are kept together on the page.
                    Dim section As New NonBreakingTextSection(_report.PageType)
                    okToReport = True
                    section.AddParagraph(CaptionHelper.GetScreenControlCaption(36854, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
                    ' The stored integer is an ID into the yes/no answer table. Its display name
                    ' is looked up here and must resolve to exactly one row.
                    Dim answer As DAL.Framework.CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, result.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_FEIE.Fields.FEIEYNANSWERID), False)
                    If Not answer.Success Then Throw New CacheItemException(answer)
                    If Not answer.IsSingleRow Then Throw New CacheItemException(answer, True)
                    ' The answer paragraph passes True as the second argument while the caption
                    ' passes False, so the section can tell the two paragraphs apart.
                    section.AddParagraph(answer.Data.Rows(0).Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True)
                    _report.AddSection(section)
                End If

                Dim FEIEYEAR As Integer?

                FEIEYEAR = result.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_FEIE.Fields.FEIEYEAR)
                If FEIEYEAR IsNot Nothing Then
                    Dim section As New NonBreakingTextSection(_report.PageType)
                    okToReport = True
                    section.AddParagraph(CaptionHelper.GetScreenControlCaption(36853, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
                    ' The year is printed as its plain integer text, with no lookup.
                    section.AddParagraph(CStr(FEIEYEAR.Value), True)
                    _report.AddSection(section)
                End If

                Dim SPOUSEFEIEYNANSWERID As Integer?

                ' The spouse columns come from the same row as the taxpayer's and are handled the
                ' same way, each one independently of the others.
                SPOUSEFEIEYNANSWERID = result.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_FEIE.Fields.SPOUSEFEIEYNANSWERID)
                If SPOUSEFEIEYNANSWERID IsNot Nothing Then
                    Dim section As New NonBreakingTextSection(_report.PageType)
                    okToReport = True
                    section.AddParagraph(CaptionHelper.GetScreenControlCaption(44574, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
                    Dim answer As DAL.Framework.CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, result.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_FEIE.Fields.SPOUSEFEIEYNANSWERID), False)
                    If Not answer.Success Then Throw New CacheItemException(answer)
                    If Not answer.IsSingleRow Then Throw New CacheItemException(answer, True)
                    section.AddParagraph(answer.Data.Rows(0).Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True)
                    _report.AddSection(section)
                End If

                Dim SPOUSEFEIEYEAR As Integer?

                SPOUSEFEIEYEAR = result.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_FEIE.Fields.SPOUSEFEIEYEAR)
                If SPOUSEFEIEYEAR IsNot Nothing Then
                    Dim section As New NonBreakingTextSection(_report.PageType)
                    okToReport = True
                    section.AddParagraph(CaptionHelper.GetScreenControlCaption(44573, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
                    section.AddParagraph(CStr(SPOUSEFEIEYEAR.Value), True)
                    _report.AddSection(section)
                End If

                ' For example, when all four columns are Nothing, the block holds only the
                ' heading, this "No answers provided" line and the spacer.
                If Not okToReport Then _report.AddTextSection("No answers provided")

                _report.AddVerticalSpacerSection(1)
            End If
        End Sub
        ''' <summary>
        ''' Appends the BFR block in the same pattern as TaxReturn_FEIE, but with only the taxpayer
        ''' and spouse yes/no answers and no year fields.
        ''' </summary>
        Private Sub TaxReturn_BFR()

            Dim result As DAL.Framework.CacheItem

            'does the TaxReturn_BFR have a row? 
            result = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 8)
            If Not result.Success Then Throw New CacheItemException(result)
            If Not result.IsEmpty Then

                _report.AddTextSection("Bona Fide Residence (BFR)", , , , True, False, 10, Color.Black, Color.LightGray)

                Dim okToReport As Boolean

                Dim BFRYNANSWERID As Integer?

                ' The result variable is reused for the detail row, because the question-screen
                ' result is no longer needed once the block is known to apply.
                result = RENNONOR.DataLayer.TaxReturn_BFR.Get(_taxReturnID)
                If Not result.Success Then Throw New CacheItemException(result)
                If Not result.IsSingleRow Then Throw New CacheItemException(result, True)

                BFRYNANSWERID = result.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_BFR.Fields.BFRYNANSWERID)
                If BFRYNANSWERID IsNot Nothing Then
                    Dim section As New NonBreakingTextSection(_report.PageType)
                    okToReport = True
                    section.AddParagraph(CaptionHelper.GetScreenControlCaption(36839, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
                    Dim answer As DAL.Framework.CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, result.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_BFR.Fields.BFRYNANSWERID), False)
                    If Not answer.Success Then Throw New CacheItemException(answer)
                    If Not answer.IsSingleRow Then Throw New CacheItemException(answer, True)
                    section.AddParagraph(answer.Data.Rows(0).Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True)
                    _report.AddSection(section)
                End If

                Dim SPOUSEBFRYNANSWERID As Integer?

                SPOUSEBFRYNANSWERID = result.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_BFR.Fields.SPOUSEBFRYNANSWERID)
                If SPOUSEBFRYNANSWERID IsNot Nothing Then
                    Dim section As New NonBreakingTextSection(_report.PageType)
                    okToReport = True
                    section.AddParagraph(CaptionHelper.GetScreenControlCaption(44575, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
                    Dim answer As DAL.Framework.CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, result.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_BFR.Fields.SPOUSEBFRYNANSWERID), False)
                    If Not answer.Success Then Throw New CacheItemException(answer)
                    If Not answer.IsSingleRow Then Throw New CacheItemException(answer, True)
                    section.AddParagraph(answer.Data.Rows(0).Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True)
                    _report.AddSection(section)
                End If

                ' This caption section is added whether or not any answer was found. It always
                ' appears after the answers and before any "No answers provided" line.
                _report.AddTextSection(CaptionHelper.GetViewCellCaption(34940, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), , , , , , 10, , , True)
                If Not okToReport Then _report.AddTextSection("No answers provided")

                ' The one-unit spacer separates this block from whatever section the caller
                ' appends next.
                _report.AddVerticalSpacerSection(1)

            End If
        End Sub
    End Class

End Namespace
