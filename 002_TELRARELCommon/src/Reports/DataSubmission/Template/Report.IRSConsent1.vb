' Appends one block to the tax-return data-submission report, using the shared _report builder and
' the return, client, year, spouse and workflow fields that other parts of the partial Report
' class hold. A question-screen lookup decides whether anything is written at all. If it is, a
' single consent row is loaded, a heading and fixed captions are printed, and a label/value block
' is added for each answer field that holds a value. Any data-layer failure throws
' CacheItemException and stops the report. A local flag records whether any answer block was
' written, so a placeholder line can stand in when none were.
Imports System.Drawing
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace Reports.DataSubmission.Template
  Partial Public Class Report
    Implements IReport

#Region " Declarations "

#End Region

#Region " Section Code "

    ''' <summary>
    ''' Writes the block in a fixed order: heading, five captions, first and last name, a sixth
    ''' caption, the yes/no answer, the date, the placeholder if needed, and a trailing spacer.
    ''' </summary>
    Private Sub TaxReturn_IRSConsent1()
      ' A failed fetch aborts the report, while an empty result skips the block below without an
      ' error.
      Dim qsData As DAL.Framework.CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 150, Nothing)
      If qsData.Success = False Then
        Throw New CacheItemException(qsData, False, False)
      End If

      ' When the question-screen data is empty, nothing is added here, not even the trailing
      ' spacer.
      If qsData.IsEmpty = False Then
        _report.AddTextSection("IRS Consent 1", Nothing, AlignmentH.Left, AbstractBorderType.None, True, False, 10, Color.Black, Color.LightGray, False, False, False, 0, Nothing, SpacerType.BetweenSection)

        ' The consent data must be exactly one row, because every read below indexes Rows(0); zero
        ' or several rows throw before any of them run.
        Dim data As DAL.Framework.CacheItem = RENNONOR.DataLayer.TaxReturn_IRSConsent1.Get(_taxReturnID, Nothing)
        If data.Success = False Then
          Throw New CacheItemException(data, False, False)
        ElseIf data.IsSingleRow = False Then
          Throw New CacheItemException(data, True, False)
        End If

        ' Every caption is looked up by ID with the same context arguments, so its wording comes
        ' from the caption store rather than from this code.
        _report.AddTextSection(CaptionHelper.GetViewCellCaption(46813, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), Nothing, AlignmentH.Left, AbstractBorderType.None, False, False, 10, Nothing, Nothing, True, False, False, 0, Nothing, SpacerType.BetweenSection)
        _report.AddTextSection(CaptionHelper.GetViewCellCaption(46814, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), Nothing, AlignmentH.Left, AbstractBorderType.None, False, False, 10, Nothing, Nothing, True, False, False, 0, Nothing, SpacerType.BetweenSection)

        _report.AddTextSection(CaptionHelper.GetViewCellCaption(46732, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), Nothing, AlignmentH.Left, AbstractBorderType.None, False, False, 10, Nothing, Nothing, True, False, False, 0, Nothing, SpacerType.BetweenSection)
        _report.AddTextSection(CaptionHelper.GetViewCellCaption(46733, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), Nothing, AlignmentH.Left, AbstractBorderType.None, False, False, 10, Nothing, Nothing, True, False, False, 0, Nothing, SpacerType.BetweenSection)

        _report.AddTextSection(CaptionHelper.GetViewCellCaption(46736, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), Nothing, AlignmentH.Left, AbstractBorderType.None, False, False, 10, Nothing, Nothing, True, False, False, 0, Nothing, SpacerType.BetweenSection)

        ' The variable is reused, but each answer gets a newly built section that is added before
        ' the next one is created.
        Dim nonBreakingSection As NonBreakingTextSection
        ' Only answer blocks set this flag; the captions above and below never do.
        Dim populated As Boolean = False

        ' The test is for Nothing only, so an empty string still produces a block and counts as
        ' answered.
        If data.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.TaxReturn_IRSConsent1.Fields.IRSConsent1FirstName) IsNot Nothing Then
          nonBreakingSection = New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)

          populated = True
          ' Each block holds a label paragraph followed by a value paragraph; the two calls differ
          ' in their second argument.
          nonBreakingSection.AddParagraph("First Name", False, Nothing, Nothing, False, False)
          nonBreakingSection.AddParagraph(data.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.TaxReturn_IRSConsent1.Fields.IRSConsent1FirstName), True, Nothing, Nothing, False, False)
          _report.AddSection(nonBreakingSection, SpacerType.BetweenSection)
        End If

        If data.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.TaxReturn_IRSConsent1.Fields.IRSConsent1LastName) IsNot Nothing Then
          nonBreakingSection = New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)

          populated = True
          nonBreakingSection.AddParagraph("Last Name", False, Nothing, Nothing, False, False)
          nonBreakingSection.AddParagraph(data.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.TaxReturn_IRSConsent1.Fields.IRSConsent1LastName), True, Nothing, Nothing, False, False)
          _report.AddSection(nonBreakingSection, SpacerType.BetweenSection)
        End If

        ' This caption is printed whether or not the yes/no answer below exists.
        _report.AddTextSection(CaptionHelper.GetViewCellCaption(46735, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), Nothing, AlignmentH.Left, AbstractBorderType.None, False, False, 10, Nothing, Nothing, True, False, False, 0, Nothing, SpacerType.BetweenSection)
        Dim yesNoAnswerID As Integer? = data.Data.Rows(0).Field(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_IRSConsent1.Fields.IRSConsent1YNAnswerID)
        If yesNoAnswerID.HasValue Then
          nonBreakingSection = New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)

          populated = True
          nonBreakingSection.AddParagraph(CaptionHelper.GetScreenControlCaption(48675, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
          ' The stored ID is turned into its display name through a second lookup, which must also
          ' return exactly one row or the report throws.
          Dim ynAnswerData As DAL.Framework.CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, data.Data.Rows(0).Field(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_IRSConsent1.Fields.IRSConsent1YNAnswerID), False, Nothing)
          If ynAnswerData.Success = False Then
            Throw New CacheItemException(ynAnswerData, False, False)
          ElseIf ynAnswerData.IsSingleRow = False Then
            Throw New CacheItemException(ynAnswerData, True, False)
          End If
          nonBreakingSection.AddParagraph(ynAnswerData.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNAnswerName), True, Nothing, Nothing, False, False)
          _report.AddSection(nonBreakingSection, SpacerType.BetweenSection)
        End If

        ' The date block appears only when the nullable date holds a value.
        If data.Data.Rows(0).Field(Of Date?)(TELRAREL.Common.DAL.Silos.TaxReturn_IRSConsent1.Fields.IRSConsent1DateTime).HasValue Then
          nonBreakingSection = New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)

          populated = True
          nonBreakingSection.AddParagraph(CaptionHelper.GetScreenControlCaption(48679, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
          ' The date is turned into text with CStr and passed along with a day-month-year pattern,
          ' and its last flag is True where the other value paragraphs pass False.
          nonBreakingSection.AddParagraph(CStr(data.Data.Rows(0).Field(Of Date?)(TELRAREL.Common.DAL.Silos.TaxReturn_IRSConsent1.Fields.IRSConsent1DateTime).Value), True, Nothing, "{0:dd MMM yyyy}", False, True)
          _report.AddSection(nonBreakingSection, SpacerType.BetweenSection)
        End If

        ' If the names, the yes/no answer and the date are all absent, this single line stands in
        ' for the answers.
        If populated = False Then _report.AddTextSection("No answers provided", Nothing, AlignmentH.Left, AbstractBorderType.None, False, False, Nothing, Nothing, Nothing, False, False, False, 0, Nothing, SpacerType.BetweenSection)

        ' The spacer is added only in the non-empty branch, so it comes after the block's own
        ' sections.
        _report.AddVerticalSpacerSection(1, Nothing, False)
      End If
    End Sub

#End Region

  End Class
End Namespace
