' Adds the Identity Protection PIN part of the data submission report for the current tax return.
' It runs only when screen control 204 has an answer; it then writes a heading and loads the
' return's single IPPIN row. It can add up to four kept-together sections: the taxpayer's yes/no
' answer, the taxpayer's PIN, the spouse's yes/no answer and the spouse's PIN. Each section is a
' caption looked up by screen control id, followed by its value. If none of the four is present, a
' "No answers provided" line is written instead, and a vertical spacer always closes the part.
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports System.Drawing
Imports TELRAREL.Common.Structures
Imports System.Collections.Concurrent
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Styles
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Structures.DataCollections
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace Reports.DataSubmission.Template
  Partial Public Class Report
    Implements IReport

#Region "Steps"

#Region "Data Submission"
    Private Sub TaxReturn_IPPIN()

      ' This answer gates the whole part: when it is empty, nothing is written, not even the
      ' heading or the closing spacer.
      Dim ippinYNAnswer As CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(, _taxReturnID, 204) 'screen control id = 204
      If ippinYNAnswer.Success = False Then Throw New CacheItemException(ippinYNAnswer)

      If ippinYNAnswer.IsEmpty = False Then
        ' The heading uses size 10 black text on a light gray background.
        _report.AddTextSection("Identity Protection PIN", , , , True, , New Nullable(Of Double)(10), New Nullable(Of Color)(Drawing.Color.Black), New Nullable(Of Color)(Color.LightGray), False)

        Dim ippin As CacheItem = RENNONOR.DataLayer.TaxReturn_IPPIN.Get(_taxReturnID)
        If Not ippin.Success Then Throw New CacheItemException(ippin)
        ' Exactly one IPPIN row is required; zero or several rows throw, so every use of Rows(0)
        ' below reads that single row.
        If Not ippin.IsSingleRow Then Throw New CacheItemException(ippin, True)

        ' Any of the four blocks that adds a section sets this flag; it stays False only when all
        ' four fields are null.
        Dim ippinyes As Boolean = False

        ' The stored value is an answer id, not text, so its display name is fetched from
        ' YNAnswer, which must also return exactly one row.
        If ippin.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_IPPIN.Fields.IPPINYNANSWERID).HasValue = True Then
          ' Caption and value go into one NonBreakingTextSection so the pair is kept together on
          ' the page.
          Dim answerText As New NonBreakingTextSection(_report.PageType)
          ippinyes = True 'something was added
          answerText.AddParagraph(CaptionHelper.GetScreenControlCaption(53429, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
          Dim answer As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(, ippin.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_IPPIN.Fields.IPPINYNANSWERID))
          If Not answer.Success Then Throw New CacheItemException(answer)
          If Not answer.IsSingleRow Then Throw New CacheItemException(answer, True)
          answerText.AddParagraph(answer.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True)
          _report.AddSection(answerText, SpacerType.Bottom)
        End If

        ' Only Nothing is skipped; an empty-string PIN still adds a section and counts as an
        ' answer.
        If ippin.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_IPPIN.Fields.IPPIN) IsNot Nothing Then
          Dim answerText As New NonBreakingTextSection(_report.PageType)
          ippinyes = True 'something was added
          answerText.AddParagraph(CaptionHelper.GetScreenControlCaption(53428, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
          answerText.AddParagraph(ippin.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_IPPIN.Fields.IPPIN), True)
          _report.AddSection(answerText, SpacerType.Bottom)
        End If

        ' The spouse blocks repeat the taxpayer ones with their own caption ids, and they run
        ' whatever _inclSpouse_IsYes holds, since that flag only feeds the caption lookup.
        If ippin.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_IPPIN.Fields.SPOUSEIPPINYNANSWERID).HasValue = True Then
          Dim answerText As New NonBreakingTextSection(_report.PageType)
          ippinyes = True 'something was added
          answerText.AddParagraph(CaptionHelper.GetScreenControlCaption(53431, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
          Dim answer As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(, ippin.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_IPPIN.Fields.SPOUSEIPPINYNANSWERID))
          If Not answer.Success Then Throw New CacheItemException(answer)
          If Not answer.IsSingleRow Then Throw New CacheItemException(answer, True)
          answerText.AddParagraph(answer.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True)
          _report.AddSection(answerText, SpacerType.Bottom)
        End If

        If ippin.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_IPPIN.Fields.SPOUSEIPPIN) IsNot Nothing Then
          Dim answerText As New NonBreakingTextSection(_report.PageType)
          ippinyes = True 'something was added
          answerText.AddParagraph(CaptionHelper.GetScreenControlCaption(53430, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
          answerText.AddParagraph(ippin.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_IPPIN.Fields.SPOUSEIPPIN), True)
          _report.AddSection(answerText, SpacerType.Bottom)
        End If

        ' For example, a row with all four fields null yields the heading, this text, and then the
        ' spacer.
        If ippinyes = False Then
          _report.AddTextSection("No answers provided")
        End If

        _report.AddVerticalSpacerSection(1)
      End If

    End Sub

#End Region

#End Region

  End Class
End Namespace
