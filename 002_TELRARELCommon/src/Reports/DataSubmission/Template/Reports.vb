' Adds the Specified Foreign Financial Assets block to the data-submission report for the current
' tax return. A question-screen answer decides whether the block appears at all. When it does, the
' method writes a heading and fixed captions, then reads the return's single FATCA asset row. The
' stored yes/no answer and the country text each get their own section. Every failed or malformed
' lookup throws CacheItemException instead of skipping the block. Relies on the _taxReturnID,
' _clientID and related fields being set before it runs.
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Sections
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports System.Drawing

Namespace Reports.DataSubmission.Template

    Partial Public Class Report
        Implements IReport

        Private Sub TaxReturn_FATCAAsset()

            '
            ' Specified Foreign Financial Assets
            '
            Dim cachItmFATCAAssetYNANSWER As CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(, _taxReturnID, 74)
            ' A failed lookup aborts report generation by throwing rather than omitting this
            ' block.
            If Not cachItmFATCAAssetYNANSWER.Success Then Throw New CacheItemException(cachItmFATCAAssetYNANSWER)

            ' An empty answer omits the whole block, heading included.
            If Not cachItmFATCAAssetYNANSWER.IsEmpty Then

                _report.AddTextSection("Specified Foreign Financial Assets", , , , True, , 10, Color.Black, Color.LightGray)

                Dim cchItmFATCAAsset As CacheItem = RENNONOR.DataLayer.TaxReturn_FATCAAsset.Get(_taxReturnID)
                If Not cchItmFATCAAsset.Success Then Throw New CacheItemException(cchItmFATCAAsset)
                ' Exactly one asset row must exist; zero or several rows throw.
                If Not cchItmFATCAAsset.IsSingleRow Then Throw New CacheItemException(cchItmFATCAAsset, True)

                ' These five captions are written unconditionally, before checking whether either
                ' field below has a value. Each caption is resolved from the client, return type,
                ' tax year, spouse flag and workflow type.
                _report.AddTextSection(CaptionHelper.GetViewCellCaption(34608, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), , , , , , 10, , , True)
                _report.AddTextSection(CaptionHelper.GetViewCellCaption(34407, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), , , , , , 10, , , True)
                _report.AddTextSection(CaptionHelper.GetViewCellCaption(34408, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), , , , , , 10, , , True)
                _report.AddTextSection(CaptionHelper.GetViewCellCaption(34409, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), , , , , , 10, , , True)

                _report.AddTextSection(CaptionHelper.GetViewCellCaption(34609, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), , , , , , 10, , , True)

                ' Starts False and is set by either branch below, so the fallback text appears
                ' only when neither field produced output.
                Dim anythingOutput As Boolean

                ' A null answer ID skips this section; any non-null ID is resolved to its display
                ' name.
                If cchItmFATCAAsset.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_FATCAAsset.Fields.FATCAASSETYNANSWERID) IsNot Nothing Then
                    Dim fatcaAssetAnswerSection As New NonBreakingTextSection(_report.PageType)
                    anythingOutput = True

                    fatcaAssetAnswerSection.AddParagraph(CaptionHelper.GetScreenControlCaption(36836, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                    Dim cchItmFATCAAssetYNAnswer As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(, cchItmFATCAAsset.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_FATCAAsset.Fields.FATCAASSETYNANSWERID))
                    If Not cchItmFATCAAssetYNAnswer.Success Then Throw New CacheItemException(cchItmFATCAAssetYNAnswer)
                    ' The stored answer ID must match exactly one YNAnswer row, or the report
                    ' throws.
                    If Not cchItmFATCAAssetYNAnswer.IsSingleRow Then Throw New CacheItemException(cchItmFATCAAssetYNAnswer, True)
                    fatcaAssetAnswerSection.AddParagraph(cchItmFATCAAssetYNAnswer.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True)
                    _report.AddSection(fatcaAssetAnswerSection)

                End If

                ' Only Nothing skips this section; an empty string still counts as output.
                If Not cchItmFATCAAsset.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_FATCAAsset.Fields.FBARASSETCOUNTRYTEXT) Is Nothing Then
                    Dim fatcaAssetCountrySection As New NonBreakingTextSection(_report.PageType)
                    anythingOutput = True

                    fatcaAssetCountrySection.AddParagraph(CaptionHelper.GetScreenControlCaption(47521, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))
                    fatcaAssetCountrySection.AddParagraph(cchItmFATCAAsset.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_FATCAAsset.Fields.FBARASSETCOUNTRYTEXT), True)
                    _report.AddSection(fatcaAssetCountrySection)
                End If

                ' Example: a null answer ID and null country text leave only "No answers provided"
                ' beneath the captions.
                If Not anythingOutput Then
                    _report.AddTextSection("No answers provided")
                End If

                ' The spacer is added only when the block was written, separating it from the next
                ' content.
                _report.AddVerticalSpacerSection(1)
            End If
        End Sub


    End Class

End Namespace
