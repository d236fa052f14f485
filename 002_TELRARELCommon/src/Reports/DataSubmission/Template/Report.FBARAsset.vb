' Renders the foreign financial accounts part of a tax return data submission report, as one
' member of the partial Report class. The routine first reads a question-screen cache item and
' builds nothing unless it has content. It then loads the FBAR asset row for the return and adds
' one non-breaking text section per filled field: four yes/no answers, each looked up by ID for
' its display name, and two decimal balances printed in blue. A local flag records whether any
' section was added, so a placeholder line appears when all six fields are null. Every failed
' fetch, and every lookup that isn't a single row, throws a CacheItemException.
Imports System.Drawing
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Constants
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Namespace Reports.DataSubmission.Template
Partial Public Class Report
    Implements Interfaces.IReport

    Private Sub TaxReturn_FBARAsset()

        'Question Screen
        Dim cTaxReturn As CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(, _taxReturnID, 73)
        ' A failed question-screen fetch stops the whole report with an exception rather than
        ' skipping this part.
        If Not cTaxReturn.Success Then Throw New CacheItemException(cTaxReturn)

        ' An empty result leaves the report untouched here: no header, no placeholder and no
        ' spacer.
        If Not cTaxReturn.IsEmpty Then 'Only load if atleast one answer is part of Filing ("Y"), otherwise don't.

            ' The grey header goes in before the asset row is fetched and checked.
            _report.AddTextSection("Foreign Financial Accounts", , , , True, , 10, Color.Black, Color.LightGray)

            Dim c As CacheItem = RENNONOR.DataLayer.TaxReturn_FBARAsset.Get(_taxReturnID)
            If Not c.Success Then Throw New CacheItemException(c)

            ' This check is what makes Rows(0) below valid; every later read uses that one row.
            If Not c.IsSingleRow Then Throw New CacheItemException(c, True)

            ' Subtitle comes from a view-cell caption resolved against the client, return type,
            ' year, spouse and workflow settings.
            _report.AddTextSection(CaptionHelper.GetViewCellCaption(34605, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), , , , , , 10, , , True)


            ' Set by any of the six blocks below, the two balance blocks included, despite the
            ' name.
            Dim Results_FBARForeignAccountYNAnswer As Boolean = False
            ' Field(Of Integer?) yields Nothing for a DBNull column, so an unanswered question
            ' gets no section at all.
            If c.Data.Rows(0).Field(Of Integer?)(Silos.TaxReturn_FBARAsset.Fields.FOREIGNACCOUNTYNANSWERID) IsNot Nothing Then
                Dim tbl As New Sections.NonBreakingTextSection(_report.PageType)
                Results_FBARForeignAccountYNAnswer = True
                With tbl
                    .AddParagraph(CaptionHelper.GetScreenControlCaption(37687, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True))

                    ' The stored answer ID goes in as the second argument, and the lookup must
                    ' return exactly one row.
                    Dim cClient As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(, c.Data.Rows(0).Field(Of Integer?)(Silos.TaxReturn_FBARAsset.Fields.FOREIGNACCOUNTYNANSWERID))
                    If Not cClient.Success Then Throw New CacheItemException(cClient)

                    If Not cClient.IsSingleRow Then Throw New CacheItemException(cClient, True)

                    ' The answer's name is the second paragraph, under the question caption.
                    .AddParagraph(cClient.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True)
                End With
                _report.AddSection(tbl)
            End If

            ' Same pattern as the block above, with its own answer column and caption.
            If c.Data.Rows(0).Field(Of Integer?)(Silos.TaxReturn_FBARAsset.Fields.FBARASSETYNANSWERID) IsNot Nothing Then
                Dim tbl As New Sections.NonBreakingTextSection(_report.PageType)
                Results_FBARForeignAccountYNAnswer = True
                With tbl
                    .AddParagraph(CaptionHelper.GetScreenControlCaption(36857, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True))

                    Dim cClient As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(, c.Data.Rows(0).Field(Of Integer?)(Silos.TaxReturn_FBARAsset.Fields.FBARASSETYNANSWERID))
                    If Not cClient.Success Then Throw New CacheItemException(cClient)

                    If Not cClient.IsSingleRow Then Throw New CacheItemException(cClient, True)

                    .AddParagraph(cClient.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True)
                End With
                _report.AddSection(tbl)
            End If

            ' Same pattern, for the filed answer column.
            If c.Data.Rows(0).Field(Of Integer?)(Silos.TaxReturn_FBARAsset.Fields.FBARFILEDYNANSWERID) IsNot Nothing Then
                Dim tbl As New Sections.NonBreakingTextSection(_report.PageType)
                Results_FBARForeignAccountYNAnswer = True
                With tbl
                    .AddParagraph(CaptionHelper.GetScreenControlCaption(47523, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True))

                    Dim cClient As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(, c.Data.Rows(0).Field(Of Integer?)(Silos.TaxReturn_FBARAsset.Fields.FBARFILEDYNANSWERID))
                    If Not cClient.Success Then Throw New CacheItemException(cClient)

                    If Not cClient.IsSingleRow Then Throw New CacheItemException(cClient, True)

                    .AddParagraph(cClient.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True)
                End With
                _report.AddSection(tbl)
            End If

            ' Same pattern, for the filing-required answer column.
            If c.Data.Rows(0).Field(Of Integer?)(Silos.TaxReturn_FBARAsset.Fields.FBARFILINGREQYNANSWERID) IsNot Nothing Then
                Dim tbl As New Sections.NonBreakingTextSection(_report.PageType)
                Results_FBARForeignAccountYNAnswer = True
                With tbl
                    .AddParagraph(CaptionHelper.GetScreenControlCaption(47524, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True))

                    Dim cClient As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(, c.Data.Rows(0).Field(Of Integer?)(Silos.TaxReturn_FBARAsset.Fields.FBARFILINGREQYNANSWERID))
                    If Not cClient.Success Then Throw New CacheItemException(cClient)

                    If Not cClient.IsSingleRow Then Throw New CacheItemException(cClient, True)

                    .AddParagraph(cClient.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True)
                End With
                _report.AddSection(tbl)
            End If

            ' A zero balance is not Nothing, so it still prints as 0.00 and counts as an answer.
            If c.Data.Rows(0).Field(Of Decimal?)(Silos.TaxReturn_FBARAsset.Fields.USDTOTALHIGHESTPEAKBALANCE) IsNot Nothing Then
                Dim tbl As New Sections.NonBreakingTextSection(_report.PageType)
                Results_FBARForeignAccountYNAnswer = True
                With tbl
                    .AddParagraph(CaptionHelper.GetScreenControlCaption(49808, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), , Color.Blue)
                End With

                ' The format keeps two decimals and at least one integer digit, with group
                ' separators: 1234567.5 prints as 1,234,567.50 under a comma-grouping culture.
                tbl.AddParagraph(c.Data.Rows(0).Field(Of Decimal?)(Silos.TaxReturn_FBARAsset.Fields.USDTOTALHIGHESTPEAKBALANCE), True, Color.Blue, "{0:###,0.00}", True)
                _report.AddSection(tbl)
            End If

            ' Year-end balance follows the peak-balance block exactly, with its own column and
            ' caption.
            If c.Data.Rows(0).Field(Of Decimal?)(Silos.TaxReturn_FBARAsset.Fields.USDTOTALYEARENDBALANCE) IsNot Nothing Then
                Dim tbl As New Sections.NonBreakingTextSection(_report.PageType)
                Results_FBARForeignAccountYNAnswer = True
                With tbl
                    .AddParagraph(CaptionHelper.GetScreenControlCaption(49809, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), , Color.Blue)
                End With

                tbl.AddParagraph(c.Data.Rows(0).Field(Of Decimal?)(Silos.TaxReturn_FBARAsset.Fields.USDTOTALYEARENDBALANCE), True, Color.Blue, "{0:###,0.00}", True)
                _report.AddSection(tbl)
            End If

            ' Reached with the flag still False only when all six columns were null.
            If Not Results_FBARForeignAccountYNAnswer Then _report.AddTextSection("No answers provided", , , , , , , , , , , , 0)

            ' Trailing spacer is added whether or not any answers were shown, but only when the
            ' question screen had content.
            _report.AddVerticalSpacerSection(1)

        End If
    End Sub

End Class
End Namespace
