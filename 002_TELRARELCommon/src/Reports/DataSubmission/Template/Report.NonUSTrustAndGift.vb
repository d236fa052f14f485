' Renders three blocks of a tax-return data submission report into the shared _report: Non-US
' Trusts, a Gifts heading, and Gifts & Inheritance. Each method first checks a question screen or
' question set, chosen by a fixed number, for the current _taxReturnID and writes nothing when
' that lookup is empty. The two detail methods then load the return's single data row. For each
' yes/no answer ID that is set, they add a section pairing a resolved caption with the answer's
' display name. Any failed lookup, and any detail or answer lookup that is not a single row,
' throws a CacheItemException.
Imports System.Drawing
Imports System.Linq
Imports RalnoRo.Reporting.Sections
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Enums
Imports RalnoRo.Reporting.Extensions
Imports constants = RalnoRo.Reporting.Constants
Imports ERC = TELRAREL.Common.Reports.Constants
Imports TELRAREL.Common.Structures.CoreEnums

Namespace Reports.DataSubmission.Template
Partial Public Class Report
  Implements RalnoRo.Reporting.Interfaces.IReport

#Region "Class Vars"

#End Region

#Region "First/Second Level Render Methods"
#End Region

#Region "Third Level Render Methods"
  ''' <summary>
  ''' Output appears only when question screen 53 has an entry for this return; otherwise nothing is
  ''' written, not even the "No answers provided" line.
  ''' </summary>
  Private Sub TaxReturn_NonUSTrust()
    Dim trnustc As CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, Me._taxReturnID, 53, Nothing)
    ' A failed lookup raises an error rather than silently dropping the block.
    If Not trnustc.Success Then Throw New CacheItemException(trnustc, False, False)
    If Not trnustc.IsEmpty Then

      ' The heading is written before the detail row is read, so it appears even when every answer
      ' turns out to be null.
      Me._report.AddTextSection("Non-US Trusts", Nothing, AlignmentH.Left, AbstractBorderType.None, True, False, 10, Color.Black, Color.LightGray, False, False, False, 0, Nothing, SpacerType.Single)

      Dim trnusc As CacheItem = RENNONOR.DataLayer.TaxReturn_NonUSTrust.Get(Me._taxReturnID, Nothing)
      If Not trnusc.Success Then Throw New CacheItemException(trnusc, False, False)
      ' Once the screen exists, the detail row must exist exactly once; a missing or duplicated
      ' row is treated as an error, which is what lets Rows(0) be read directly below.
      If Not trnusc.IsSingleRow Then Throw New CacheItemException(trnusc, True, False)

      ' Set by each answered question so the fallback line is written only when every answer ID is
      ' null.
      Dim hasData As Boolean = False

      ' A null ID means the question has no answer, and the whole caption-and-answer pair is
      ' skipped rather than printed blank.
      Dim n1 As Integer? = trnusc.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_NonUSTrust.Fields.NONUSTRUSTYNANSWERID)
      If n1.HasValue Then

        Dim section As New NonBreakingTextSection(Me._report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)

        hasData = True

        ' The caption comes from screen control 36901, resolved against client, return type, tax
        ' year, spouse inclusion and workflow type, so its wording can differ between returns.
        section.AddParagraph(CaptionHelper.GetScreenControlCaption(36901, Me._clientID, Me._taxReturnTypeID, Me._taxYear, Me._inclSpouse_IsYes, Me._workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)

        ' Converts the stored answer ID into its display name; the ID must resolve to exactly one
        ' YNAnswer row.
        Dim yna As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, trnusc.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_NonUSTrust.Fields.NONUSTRUSTYNANSWERID), False, Nothing)
        If Not yna.Success Then Throw New CacheItemException(yna, False, False)
        If Not yna.IsSingleRow Then Throw New CacheItemException(yna, True, False)
        ' This call differs from the caption paragraph only in its second argument, True instead
        ' of False, which sets the answer apart from its caption.
        section.AddParagraph(yna.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)

        Me._report.AddSection(section, SpacerType.Single)

      End If

      ' The second question, with caption 49752, is checked independently of the first, so either,
      ' both or neither pair can appear.
      Dim n2 As Integer? = trnusc.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_NonUSTrust.Fields.NONUSTRUSTQUESTIONNAIREYNANSWERID)
      If n2.HasValue Then

        Dim section As New NonBreakingTextSection(Me._report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)

        hasData = True

        section.AddParagraph(CaptionHelper.GetScreenControlCaption(49752, Me._clientID, Me._taxReturnTypeID, Me._taxYear, Me._inclSpouse_IsYes, Me._workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)

        Dim yna As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, trnusc.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_NonUSTrust.Fields.NONUSTRUSTQUESTIONNAIREYNANSWERID), False, Nothing)
        If Not yna.Success Then Throw New CacheItemException(yna, False, False)
        If Not yna.IsSingleRow Then Throw New CacheItemException(yna, True, False)
        section.AddParagraph(yna.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)

        Me._report.AddSection(section, SpacerType.Single)

      End If

      ' For example, with both IDs null the block reads the heading followed by "No answers
      ' provided".
      If Not hasData Then
        Me._report.AddTextSection("No answers provided", Nothing, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, False, 0, Nothing, SpacerType.Single)
      End If

      ' A trailing spacer separates this block from whatever the report renders next.
      Me._report.AddVerticalSpacerSection(1, Nothing, False)

    End If
  End Sub

  ''' <summary>
  ''' Adds only the bookmark and the top-level Gifts heading, and only when question set 17 returns
  ''' rows for this return; the detail content comes from TaxReturn_Gift.
  ''' </summary>
  Private Sub GiftsSection()
    Dim c As CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionSet.Get(17, Me._taxReturnID, False, True, Nothing, Nothing)
    If Not c.Success Then Throw New CacheItemException(c, False, False)
    If Not c.IsEmpty Then
      Me._report.AddBookmarkSection("Gifts")
      Me._report.AddTextSection("Gifts", Nothing, AlignmentH.Left, AbstractBorderType.None, True, False, 13, Color.Black, Color.DarkGray, False, False, False, 0, Nothing, SpacerType.Single)
    End If
  End Sub

  ''' <summary>
  ''' Follows the same pattern as TaxReturn_NonUSTrust, gated on question screen 26 and covering
  ''' three questions in fixed order: received gift, received corporate gift, given gift.
  ''' </summary>
  Private Sub TaxReturn_Gift()
    Dim trgc As CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, Me._taxReturnID, 26, Nothing)
    If Not trgc.Success Then Throw New CacheItemException(trgc, False, False)
    If Not trgc.IsEmpty Then

      Me._report.AddTextSection("Gifts & Inheritance", Nothing, AlignmentH.Left, AbstractBorderType.None, True, False, 10, Color.Black, Color.LightGray, False, False, False, 0, Nothing, SpacerType.Single)

      Dim trc As CacheItem = RENNONOR.DataLayer.TaxReturn_Gift.Get(Me._taxReturnID, Nothing)
      If Not trc.Success Then Throw New CacheItemException(trc, False, False)
      ' A missing or duplicated gift row is an error, so the three Rows(0) reads below all refer
      ' to the same single row.
      If Not trc.IsSingleRow Then Throw New CacheItemException(trc, True, False)

      Dim hasData As Boolean = False

      Dim n1 As Integer? = trc.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_Gift.Fields.RECEIVEDGIFTYNANSWERID)
      If n1.HasValue Then

        Dim section As New NonBreakingTextSection(Me._report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)

        hasData = True

        section.AddParagraph(CaptionHelper.GetScreenControlCaption(36862, Me._clientID, Me._taxReturnTypeID, Me._taxYear, Me._inclSpouse_IsYes, Me._workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)

        Dim yna As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, trc.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_Gift.Fields.RECEIVEDGIFTYNANSWERID), False, Nothing)
        If Not yna.Success Then Throw New CacheItemException(yna, False, False)
        If Not yna.IsSingleRow Then Throw New CacheItemException(yna, True, False)
        section.AddParagraph(yna.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)

        Me._report.AddSection(section, SpacerType.Single)

      End If

      ' Checked whether or not the first answer was present; each of the three questions stands
      ' alone.
      Dim n2 As Integer? = trc.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_Gift.Fields.RECEIVEDCORPORATEGIFTYNANSWERID)
      If n2.HasValue Then

        Dim section As New NonBreakingTextSection(Me._report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)

        hasData = True

        section.AddParagraph(CaptionHelper.GetScreenControlCaption(36861, Me._clientID, Me._taxReturnTypeID, Me._taxYear, Me._inclSpouse_IsYes, Me._workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)

        Dim yna As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, trc.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_Gift.Fields.RECEIVEDCORPORATEGIFTYNANSWERID), False, Nothing)
        If Not yna.Success Then Throw New CacheItemException(yna, False, False)
        If Not yna.IsSingleRow Then Throw New CacheItemException(yna, True, False)
        section.AddParagraph(yna.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)

        Me._report.AddSection(section, SpacerType.Single)

      End If

      ' Captions 36862, 36861 and 36860 label the three questions in the order they are rendered.
      Dim n3 As Integer? = trc.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_Gift.Fields.GIVENGIFTYNANSWERID)
      If n3.HasValue Then

        Dim section As New NonBreakingTextSection(Me._report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)

        hasData = True

        section.AddParagraph(CaptionHelper.GetScreenControlCaption(36860, Me._clientID, Me._taxReturnTypeID, Me._taxYear, Me._inclSpouse_IsYes, Me._workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)

        Dim yna As CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, trc.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_Gift.Fields.GIVENGIFTYNANSWERID), False, Nothing)
        If Not yna.Success Then Throw New CacheItemException(yna, False, False)
        If Not yna.IsSingleRow Then Throw New CacheItemException(yna, True, False)
        section.AddParagraph(yna.Data.Rows(0).Field(Of String)(YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)

        Me._report.AddSection(section, SpacerType.Single)

      End If

      ' This view-cell caption is written unconditionally after the answers, even when none exist,
      ' so in the empty case it comes before the "No answers provided" line.
      Me._report.AddTextSection(CaptionHelper.GetViewCellCaption(34322, Me._clientID, Me._taxReturnTypeID, Me._taxYear, Me._inclSpouse_IsYes, Me._workflowTypeID, True, Nothing, Nothing), Nothing, AlignmentH.Left, AbstractBorderType.None, False, False, 10, Nothing, Nothing, True, False, False, 0, Nothing, SpacerType.Single)

      ' For example, with only GIVENGIFTYNANSWERID set, hasData becomes True in the third block
      ' and this fallback is skipped.
      If Not hasData Then
        Me._report.AddTextSection("No answers provided", Nothing, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, False, 0, Nothing, SpacerType.Single)
      End If

      ' Closes the block with a single vertical spacer, matching the end of the Non-US Trusts
      ' block.
      Me._report.AddVerticalSpacerSection(1, Nothing, False)

    End If
  End Sub
#End Region

End Class
End Namespace
