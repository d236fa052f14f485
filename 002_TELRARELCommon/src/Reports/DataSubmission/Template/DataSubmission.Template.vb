' Builds the itemized deduction expenses block of a data submission report for one tax return,
' appending sections to the shared _report object. It first checks that the itemized deductions
' question screen exists for the return, and only then reads the return's single expenses row. It
' writes a heading, six caption sections, and one caption-and-answer section for each answered
' non-US or US expense question, with the answer's display name looked up by its ID. Any failed
' lookup or unexpected row count throws CacheItemException. The method relies on class fields such
' as _report, _taxReturnID and _clientID being set before it runs.
Imports System.Drawing
Imports System.Web.HttpUtility

Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.CaptionHelper
Imports TELRAREL.Common.Reports.Interfaces
Imports TELRAREL.Common.Schema.Reports
Imports TELRAREL.Common.Structures

Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections

Imports V = TELRAREL.Common.Validations

Namespace Reports.DataSubmission.Template

    Partial Public Class Report
        Implements IReport

#Region " Private Properties "

#End Region

#Region " Private Methods "

        ''' <summary>
        ''' Called with no arguments; all inputs come from the partial class's fields, and all
        ''' output is appended to _report in call order.
        ''' </summary>
        Private Sub TaxReturn_Expenses()

            Dim cacheItem_Screen As CacheItem
            Dim cacheItem_Data As CacheItem

            ' A failed fetch is an error, but an empty result is not: it means the screen has no
            ' data for this return, and the whole block is then skipped.
            cacheItem_Screen = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, ScreenEnum.Itemized_Deductions, Nothing)
            If (Not cacheItem_Screen.Success) Then Throw New CacheItemException(cacheItem_Screen, False, False)

            ' When the screen is empty, nothing at all is added to the report, not even the
            ' heading or the trailing spacer.
            If (Not cacheItem_Screen.IsEmpty) Then

                _report.AddTextSection("Itemized Deduction Expenses", Nothing, AlignmentH.Left, BorderTypes.Bottom, True, False, 10, Color.Black, Color.LightGray, False, False, False, 0, Nothing, SpacerType.Vertical)

                ' The expenses data must be exactly one row, since every field below is read from
                ' Rows(0); zero or several rows throw rather than picking a row.
                cacheItem_Data = RENNONOR.DataLayer.TaxReturn_Expenses.Get(_taxReturnID, Nothing)
                If (Not cacheItem_Data.Success) Then Throw New CacheItemException(cacheItem_Data, False, False)
                If (Not cacheItem_Data.IsSingleRow) Then Throw New CacheItemException(cacheItem_Data, True, False)

                ' Six captions are resolved by view-cell ID for this client, return type, year,
                ' spouse flag and workflow, and appear in the report in this fixed order.
                _report.AddTextSection(GetViewCellCaption(34147, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), Nothing, AlignmentH.Left, BorderTypes.Bottom, False, False, 10, Nothing, Nothing, True, False, False, 0, Nothing, SpacerType.Vertical)
                _report.AddTextSection(GetViewCellCaption(34148, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), Nothing, AlignmentH.Left, BorderTypes.Bottom, False, False, 10, Nothing, Nothing, True, False, False, 0, Nothing, SpacerType.Vertical)
                _report.AddTextSection(GetViewCellCaption(34149, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), Nothing, AlignmentH.Left, BorderTypes.Bottom, False, False, 10, Nothing, Nothing, True, False, False, 0, Nothing, SpacerType.Vertical)
                _report.AddTextSection(GetViewCellCaption(34150, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), Nothing, AlignmentH.Left, BorderTypes.Bottom, False, False, 10, Nothing, Nothing, True, False, False, 0, Nothing, SpacerType.Vertical)
                _report.AddTextSection(GetViewCellCaption(34154, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), Nothing, AlignmentH.Left, BorderTypes.Bottom, False, False, 10, Nothing, Nothing, True, False, False, 0, Nothing, SpacerType.Vertical)
                _report.AddTextSection(GetViewCellCaption(34156, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), Nothing, AlignmentH.Left, BorderTypes.Bottom, False, False, 10, Nothing, Nothing, True, False, False, 0, Nothing, SpacerType.Vertical)

                ' Starts False and is set True by either answer branch, so it records whether at
                ' least one expense question was answered.
                Dim hasAnswers As Boolean

                ' A null answer ID means the non-US question was left unanswered, so no section is
                ' added for it.
                If (cacheItem_Data.Data.Rows(0).Field(Of Int32?)(Silos.TaxReturn_Expenses.Fields.NONUSEXPENSEYNANSWERID).HasValue) Then
                    ' A non-breaking section keeps the question caption and its answer together on
                    ' one page.
                    Dim nonUS_Section As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, BorderTypes.Bottom, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
                    With nonUS_Section
                        hasAnswers = True
                        .AddParagraph(GetScreenControlCaption(ScreenControlEnum.IsYes_Expenses_Questions_Section_NonUS_Expenses, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
                        ' The stored ID is only a key; the readable answer name comes from this
                        ' lookup, which must return exactly one row.
                        Dim YNA_CacheItem As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, cacheItem_Data.Data.Rows(0).Field(Of Int32?)(Silos.TaxReturn_Expenses.Fields.NONUSEXPENSEYNANSWERID), False, Nothing)
                        If (Not YNA_CacheItem.Success) Then Throw New CacheItemException(YNA_CacheItem, False, False)
                        If (Not YNA_CacheItem.IsSingleRow) Then Throw New CacheItemException(YNA_CacheItem, True, False)
                        .AddParagraph(YNA_CacheItem.Data.Rows(0).Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)
                        ' The section is added only after both of its paragraphs are filled.
                        _report.AddSection(nonUS_Section, SpacerType.Vertical)
                    End With
                End If

                ' Same pattern for the US question; because it runs second, the non-US answer
                ' appears first when both are set.
                If (cacheItem_Data.Data.Rows(0).Field(Of Int32?)(Silos.TaxReturn_Expenses.Fields.USEXPENSEYNANSWERID).HasValue) Then
                    Dim us_Section As New NonBreakingTextSection(_report.PageType, AlignmentH.Left, BorderTypes.Bottom, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
                    With us_Section
                        hasAnswers = True
                        .AddParagraph(GetScreenControlCaption(ScreenControlEnum.IsYes_Expenses_Questions_Section_US_Expenses, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
                        Dim YNA_CacheItem As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, cacheItem_Data.Data.Rows(0).Field(Of Int32?)(Silos.TaxReturn_Expenses.Fields.USEXPENSEYNANSWERID), False, Nothing)
                        If (Not YNA_CacheItem.Success) Then Throw New CacheItemException(YNA_CacheItem, False, False)
                        If (Not YNA_CacheItem.IsSingleRow) Then Throw New CacheItemException(YNA_CacheItem, True, False)
                        .AddParagraph(YNA_CacheItem.Data.Rows(0).Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)
                        _report.AddSection(us_Section, SpacerType.Vertical)
                    End With
                End If

                ' For example, if both answer IDs are null, neither branch runs, hasAnswers stays
                ' False, and this placeholder line is shown instead.
                If (Not hasAnswers) Then
                    _report.AddTextSection("No answers provided", Nothing, AlignmentH.Left, BorderTypes.Bottom, False, False, Nothing, Nothing, Nothing, False, False, False, 0, Nothing, SpacerType.Vertical)
                End If
                ' The closing spacer is added whenever the screen exists, whether or not any
                ' answers were found.
                _report.AddVerticalSpacerSection(1, Nothing, False)

            End If

        End Sub

#End Region

    End Class

End Namespace
