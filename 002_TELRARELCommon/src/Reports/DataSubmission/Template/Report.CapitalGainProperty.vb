' Adds a "Real Property Capital Gains" block to the report for the current tax return, but only
' when question screen 66 returns data for it. Inside the block, the stored yes/no answer ID is
' looked up to get its display name, which is printed under its caption. A view caption, a
' placeholder when no answer was printed, and a spacer follow. Any failed lookup, or one that does
' not return exactly one row, throws CacheItemException and stops the block part-way.
Imports System.Drawing
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces

Namespace Reports.DataSubmission.Template

    Partial Public Class Report
        Implements IReport

        ''' <summary>
        ''' Reads _taxReturnID, _clientID, _taxYear and the other report fields, so they must be set
        ''' first, and appends sections to _report in call order.
        ''' </summary>
        Private Sub TaxReturn_CapitalGainProperty()

            Dim questionScreen As DAL.Framework.CacheItem = Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 66, Nothing)

            If Not questionScreen.Success Then Throw New Structures.CacheItemException(questionScreen, False, False)
            If Not questionScreen.IsEmpty Then

                _report.AddTextSection("Real Property Capital Gains", Nothing, AlignmentH.Left, AbstractBorderType.None, True, False, 10, Color.Black, Color.LightGray, False, False, False, 0, Nothing, SpacerType.Normal)

                ' Starts False, and only the answer branch sets it, so the placeholder prints
                ' exactly when the answer ID is null.
                Dim _anyPrinted As Boolean
                Dim capitalGain As DAL.Framework.CacheItem = Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainProperty.Get(_taxReturnID, Nothing)

                If Not capitalGain.Success Then Throw New Structures.CacheItemException(capitalGain, False, False)
                ' Zero or several rows throw here, so Rows(0) below always exists.
                If Not capitalGain.IsSingleRow Then Throw New Structures.CacheItemException(capitalGain, True, False)

                If capitalGain.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_CapitalGainProperty.Fields.CAPITALGAINPROPERTYYNANSWERID).HasValue Then

                    Dim questionNoAns As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
                    _anyPrinted = True
                    questionNoAns.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(36803, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)

                    Dim ynAnswer As DAL.Framework.CacheItem = Helpers.RENNONOR.DataLayer.YNAnswer.Get(False, capitalGain.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_CapitalGainProperty.Fields.CAPITALGAINPROPERTYYNANSWERID), False, Nothing)
                    If Not ynAnswer.Success Then Throw New Structures.CacheItemException(ynAnswer, False, False)
                    If Not ynAnswer.IsSingleRow Then Throw New Structures.CacheItemException(ynAnswer, True, False)

                    questionNoAns.AddParagraph(ynAnswer.Data.Rows(0).Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)
                    ' The section is added only after the answer lookup succeeds, so a throw
                    ' leaves no half-built question in the report.
                    _report.AddSection(questionNoAns, SpacerType.Normal)

                End If

                ' Printed whether or not an answer exists.
                _report.AddTextSection(Helpers.CaptionHelper.GetViewCellCaption(33856, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), Nothing, AlignmentH.Left, AbstractBorderType.None, False, False, 10, Nothing, Nothing, True, False, False, 0, Nothing, SpacerType.Normal)

                If Not _anyPrinted Then _report.AddTextSection("No answers provided", Nothing, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, False, 0, Nothing, SpacerType.Normal)
                _report.AddVerticalSpacerSection(1, Nothing, False)

            End If

        End Sub

    End Class

End Namespace
