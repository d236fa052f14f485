' Renders three tax-return questionnaire topics into the shared _report, one private method per
' topic, using the class fields _taxReturnID, _clientID, _taxReturnTypeID, _taxYear,
' _inclSpouse_IsYes and _workflowTypeID. Each method first asks whether a question-screen record
' exists for the return and writes nothing at all if it does not. Otherwise it appends a gray
' heading box and loads the topic's single detail row. For each populated field it appends a boxed
' caption/value pair, fetching lookup names where the field holds an ID, and it ends with a
' fallback message if no field was populated plus a closing spacer. Sections are appended to
' _report in call order, so the order of the blocks below is the order they print.
Option Explicit On
Option Infer Off

Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Extensions
Imports RalnoRo.Reporting.Sections

Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Extensions
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace Reports.DataSubmission.Template

  Partial Public Class Report
    Implements RalnoRo.Reporting.Interfaces.IReport


    ''' <summary>
    ''' Prints up to three ISA items (yes/no answer, ISA type, notes), in that fixed order, each as
    ''' its own boxed section.
    ''' </summary>
    Private Sub TaxReturn_ISA()
      ' Screen identifier 45 is passed to the question-screen lookup; whether a row comes back
      ' decides whether the topic appears at all.
      Dim ci As DAL.Framework.CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 45, Nothing)
      If Not ci.Success Then Throw New CacheItemException(ci, False, False)
      ' With no screen record, the method returns before the heading, so the topic leaves no trace
      ' in the report, not even the "No answers provided" text.
      If ci.IsEmpty Then Exit Sub

      ' The heading is a text section with black text on a light gray fill, followed by a vertical
      ' spacer.
      _report.AddTextSection("ISA",
              Nothing,
              RalnoRo.Reporting.Constants.AlignmentH.Left,
              RalnoRo.Reporting.Constants.AbstractBorderType.BoxBorderType,
              True,
              False,
              10,
              Drawing.Color.Black,
              Drawing.Color.LightGray,
              False,
              False,
              False,
              0,
              Nothing,
              RalnoRo.Reporting.Constants.SpacerType.Vertical)

      ' The detail table must return exactly one row for the return; zero or several rows throw,
      ' with the second exception argument True, unlike a failed load, which passes False.
      Dim ci_TaxReturn_ISA As DAL.Framework.CacheItem = RENNONOR.DataLayer.TaxReturn_ISA.Get(_taxReturnID, Nothing)
      If Not ci_TaxReturn_ISA.Success Then Throw New CacheItemException(ci_TaxReturn_ISA, False, False)
      If Not ci_TaxReturn_ISA.IsSingleRow Then Throw New CacheItemException(ci_TaxReturn_ISA, True, False)

      ' VB initialises this to False; any block below that emits a section flips it, and it is
      ' only read at the end to choose the fallback text.
      Dim has_data As Boolean
      ' Field(Of Integer?) turns a DBNull cell into Nothing, so an unanswered yes/no question
      ' skips this whole block rather than failing.
      If ci_TaxReturn_ISA.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_ISA.Fields.ISAYNANSWERID).HasValue Then
        ' Caption and value go into one section object, so they are added to the report together
        ' by the single AddSection call below.
        Dim c As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.BoxBorderType, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
        has_data = True
        ' The caption text is resolved from a numeric control ID plus the client, return type,
        ' year, spouse flag and workflow, so wording can differ per return. The second
        ' AddParagraph argument is False here for the caption and True for the value paragraph.
        c.AddParagraph(CaptionHelper.GetScreenControlCaption(36873, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
        ' The stored column is only an ID; its display name comes from the YNAnswer lookup, which
        ' must also yield exactly one row or the method throws.
        Dim ci_YNAnswerResult As DAL.Framework.CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, ci_TaxReturn_ISA.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_ISA.Fields.ISAYNANSWERID), False, Nothing)
        If Not ci_YNAnswerResult.Success Then Throw New CacheItemException(ci_YNAnswerResult, False, False)
        If Not ci_YNAnswerResult.IsSingleRow Then Throw New CacheItemException(ci_YNAnswerResult, True, False)
        c.AddParagraph(ci_YNAnswerResult.Data.Rows(0).Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)

        _report.AddSection(c, RalnoRo.Reporting.Constants.SpacerType.Vertical)
      End If
      ' Same pattern as the answer block, but the ID resolves through the ISAType lookup to print
      ' the type name.
      If ci_TaxReturn_ISA.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_ISA.Fields.ISATYPEID).HasValue Then
        Dim c As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.BoxBorderType, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
        has_data = True
        c.AddParagraph(CaptionHelper.GetScreenControlCaption(36872, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
        Dim ci_LookupV1ResultISAType As DAL.Framework.CacheItem = RENNONOR.DataLayer.ISAType.Get(ci_TaxReturn_ISA.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_ISA.Fields.ISATYPEID), Nothing)
        If Not ci_LookupV1ResultISAType.Success Then Throw New CacheItemException(ci_LookupV1ResultISAType, False, False)
        If Not ci_LookupV1ResultISAType.IsSingleRow Then Throw New CacheItemException(ci_LookupV1ResultISAType, True, False)
        c.AddParagraph(ci_LookupV1ResultISAType.Data.Rows(0).Field(Of String)(DAL.Silos.ISAType.Fields.ISATYPENAME), True, Nothing, Nothing, False, False)

        _report.AddSection(c, RalnoRo.Reporting.Constants.SpacerType.Vertical)
      End If
      ' Notes are tested only for Nothing, so an empty string still passes: "" yields a block with
      ' the caption and a blank value, and it sets has_data.
      If ci_TaxReturn_ISA.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_ISA.Fields.ISANOTES) IsNot Nothing Then
        Dim c As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.BoxBorderType, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
        has_data = True
        c.AddParagraph(CaptionHelper.GetScreenControlCaption(36871, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
        ' Notes are printed as stored, with no lookup.
        c.AddParagraph(ci_TaxReturn_ISA.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_ISA.Fields.ISANOTES), True, Nothing, Nothing, False, False)

        _report.AddSection(c, RalnoRo.Reporting.Constants.SpacerType.Vertical)
      End If
      ' Reached only when all three fields are null. For example, a screen record exists but the
      ' detail row has a null answer ID, a null type ID and null notes, giving the heading
      ' followed by "No answers provided".
      If Not has_data Then _report.AddTextSection("No answers provided", Nothing, RalnoRo.Reporting.Constants.AlignmentH.Left, RalnoRo.Reporting.Constants.AbstractBorderType.BoxBorderType, False, False, Nothing, Nothing, Nothing, False, False, False, 0, Nothing, RalnoRo.Reporting.Constants.SpacerType.Vertical)
      ' Closing spacer, appended on every path that got past the screen check, so the next topic
      ' starts separated from this one.
      _report.AddVerticalSpacerSection(1, Nothing, False)
    End Sub
    ''' <summary>
    ''' Same flow as the ISA method, but for screen identifier 52 and with only two items: the
    ''' yes/no answer and notes.
    ''' </summary>
    Private Sub TaxReturn_NonUSFund()
      Dim ci As DAL.Framework.CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 52, Nothing)
      If Not ci.Success Then Throw New CacheItemException(ci, False, False)
      ' No screen record means no heading and no fallback text for this topic.
      If ci.IsEmpty Then Exit Sub

      _report.AddTextSection("Non-US Funds, ETFs, Unit Trusts",
              Nothing,
              RalnoRo.Reporting.Constants.AlignmentH.Left,
              RalnoRo.Reporting.Constants.AbstractBorderType.BoxBorderType,
              True,
              False,
              10,
              Drawing.Color.Black,
              Drawing.Color.LightGray,
              False,
              False,
              False,
              0,
              Nothing,
              RalnoRo.Reporting.Constants.SpacerType.Vertical)

      Dim ci_TaxReturn_NonUSFund As DAL.Framework.CacheItem = RENNONOR.DataLayer.TaxReturn_NonUSFund.Get(_taxReturnID, Nothing)
      If Not ci_TaxReturn_NonUSFund.Success Then Throw New CacheItemException(ci_TaxReturn_NonUSFund, False, False)
      ' Exactly one detail row is required; otherwise the method throws the same way as the ISA
      ' method.
      If Not ci_TaxReturn_NonUSFund.IsSingleRow Then Throw New CacheItemException(ci_TaxReturn_NonUSFund, True, False)

      Dim has_data As Boolean
      ' A null answer ID skips the block; a value is resolved through the YNAnswer lookup below.
      If ci_TaxReturn_NonUSFund.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_NonUSFund.Fields.NONUSFUNDYNANSWERID).HasValue Then
        Dim c As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.BoxBorderType, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
        has_data = True
        c.AddParagraph(CaptionHelper.GetScreenControlCaption(36886, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
        Dim ci_YNAnswerResult As DAL.Framework.CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, ci_TaxReturn_NonUSFund.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_NonUSFund.Fields.NONUSFUNDYNANSWERID), False, Nothing)
        If Not ci_YNAnswerResult.Success Then Throw New CacheItemException(ci_YNAnswerResult, False, False)
        If Not ci_YNAnswerResult.IsSingleRow Then Throw New CacheItemException(ci_YNAnswerResult, True, False)
        c.AddParagraph(ci_YNAnswerResult.Data.Rows(0).Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)

        _report.AddSection(c, RalnoRo.Reporting.Constants.SpacerType.Vertical)
      End If
      ' As with ISA notes, only Nothing is excluded, so an empty notes string still prints a
      ' captioned block and counts as data.
      If ci_TaxReturn_NonUSFund.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_NonUSFund.Fields.NONUSFUNDNOTES) IsNot Nothing Then
        Dim c As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.BoxBorderType, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
        has_data = True
        c.AddParagraph(CaptionHelper.GetScreenControlCaption(36885, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
        c.AddParagraph(ci_TaxReturn_NonUSFund.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_NonUSFund.Fields.NONUSFUNDNOTES), True, Nothing, Nothing, False, False)

        _report.AddSection(c, RalnoRo.Reporting.Constants.SpacerType.Vertical)
      End If
      ' Shown only when neither the answer ID nor the notes are set.
      If Not has_data Then _report.AddTextSection("No answers provided", Nothing, RalnoRo.Reporting.Constants.AlignmentH.Left, RalnoRo.Reporting.Constants.AbstractBorderType.BoxBorderType, False, False, Nothing, Nothing, Nothing, False, False, False, 0, Nothing, RalnoRo.Reporting.Constants.SpacerType.Vertical)
      _report.AddVerticalSpacerSection(1, Nothing, False)
    End Sub
    ''' <summary>
    ''' Same flow as the ISA method, for screen identifier 49, with three items (yes/no answer,
    ''' contribution type, notes). Two fixed caption lines are printed before them.
    ''' </summary>
    Private Sub TaxReturn_NonUSEmployerPension()
      Dim ci As DAL.Framework.CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 49, Nothing)
      If Not ci.Success Then Throw New CacheItemException(ci, False, False)
      ' Returning here skips the heading and the two fixed caption lines as well.
      If ci.IsEmpty Then Exit Sub

      _report.AddTextSection("Non-US Employer Pension",
              Nothing,
              RalnoRo.Reporting.Constants.AlignmentH.Left,
              RalnoRo.Reporting.Constants.AbstractBorderType.BoxBorderType,
              True,
              False,
              10,
              Drawing.Color.Black,
              Drawing.Color.LightGray,
              False,
              False,
              False,
              0,
              Nothing,
              RalnoRo.Reporting.Constants.SpacerType.Vertical)

      Dim ci_TaxReturn_NonUSEmployerPension As DAL.Framework.CacheItem = RENNONOR.DataLayer.TaxReturn_NonUSEmployerPension.Get(_taxReturnID, Nothing)
      If Not ci_TaxReturn_NonUSEmployerPension.Success Then Throw New CacheItemException(ci_TaxReturn_NonUSEmployerPension, False, False)
      ' A single detail row is required before anything below reads Rows(0).
      If Not ci_TaxReturn_NonUSEmployerPension.IsSingleRow Then Throw New CacheItemException(ci_TaxReturn_NonUSEmployerPension, True, False)

      ' These two caption lines come from GetViewCellCaption rather than GetScreenControlCaption.
      ' They are appended unconditionally, before has_data is evaluated, so they appear even when
      ' the fallback text follows.
      _report.AddTextSection(CaptionHelper.GetViewCellCaption(33849, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), Nothing, RalnoRo.Reporting.Constants.AlignmentH.Left, RalnoRo.Reporting.Constants.AbstractBorderType.BoxBorderType, False, False, 10, Nothing, Nothing, True, False, False, 0, Nothing, RalnoRo.Reporting.Constants.SpacerType.Vertical)
      _report.AddTextSection(CaptionHelper.GetViewCellCaption(34324, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), Nothing, RalnoRo.Reporting.Constants.AlignmentH.Left, RalnoRo.Reporting.Constants.AbstractBorderType.BoxBorderType, False, False, 10, Nothing, Nothing, True, False, False, 0, Nothing, RalnoRo.Reporting.Constants.SpacerType.Vertical)

      Dim has_data As Boolean
      ' A null yes/no ID skips this block; otherwise the name is fetched from YNAnswer and must be
      ' a single row.
      If ci_TaxReturn_NonUSEmployerPension.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_NonUSEmployerPension.Fields.NONUSEMPLOYERPENSIONYNANSWERID).HasValue Then
        Dim c As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.BoxBorderType, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
        has_data = True
        c.AddParagraph(CaptionHelper.GetScreenControlCaption(36773, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
        Dim ci_YNAnswerResult As DAL.Framework.CacheItem = RENNONOR.DataLayer.YNAnswer.Get(False, ci_TaxReturn_NonUSEmployerPension.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_NonUSEmployerPension.Fields.NONUSEMPLOYERPENSIONYNANSWERID), False, Nothing)
        If Not ci_YNAnswerResult.Success Then Throw New CacheItemException(ci_YNAnswerResult, False, False)
        If Not ci_YNAnswerResult.IsSingleRow Then Throw New CacheItemException(ci_YNAnswerResult, True, False)
        c.AddParagraph(ci_YNAnswerResult.Data.Rows(0).Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)

        _report.AddSection(c, RalnoRo.Reporting.Constants.SpacerType.Vertical)
      End If
      ' The contribution type is stored as an ID and printed by name through the
      ' PensionContributionType lookup, which must return exactly one row.
      If ci_TaxReturn_NonUSEmployerPension.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_NonUSEmployerPension.Fields.NONUSEMPLOYERPENSIONCONTRIBUTIONTYPEID).HasValue Then
        Dim c As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.BoxBorderType, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
        has_data = True
        c.AddParagraph(CaptionHelper.GetScreenControlCaption(36772, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
        Dim ci_LookupV1ResultPensionContributionType As DAL.Framework.CacheItem = RENNONOR.DataLayer.PensionContributionType.Get(ci_TaxReturn_NonUSEmployerPension.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_NonUSEmployerPension.Fields.NONUSEMPLOYERPENSIONCONTRIBUTIONTYPEID), Nothing)
        If Not ci_LookupV1ResultPensionContributionType.Success Then Throw New CacheItemException(ci_LookupV1ResultPensionContributionType, False, False)
        If Not ci_LookupV1ResultPensionContributionType.IsSingleRow Then Throw New CacheItemException(ci_LookupV1ResultPensionContributionType, True, False)
        c.AddParagraph(ci_LookupV1ResultPensionContributionType.Data.Rows(0).Field(Of String)(DAL.Silos.PensionContributionType.Fields.PENSIONCONTRIBUTIONTYPENAME), True, Nothing, Nothing, False, False)

        _report.AddSection(c, RalnoRo.Reporting.Constants.SpacerType.Vertical)
      End If
      ' Any non-Nothing notes value, including an empty string, produces a block and sets
      ' has_data.
      If ci_TaxReturn_NonUSEmployerPension.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_NonUSEmployerPension.Fields.NONUSEMPLOYERPENSIONNOTES) IsNot Nothing Then
        Dim c As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.BoxBorderType, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
        has_data = True
        c.AddParagraph(CaptionHelper.GetScreenControlCaption(36771, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)
        c.AddParagraph(ci_TaxReturn_NonUSEmployerPension.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_NonUSEmployerPension.Fields.NONUSEMPLOYERPENSIONNOTES), True, Nothing, Nothing, False, False)

        _report.AddSection(c, RalnoRo.Reporting.Constants.SpacerType.Vertical)
      End If
      ' Shown after the two fixed caption lines when none of the three fields is populated.
      If Not has_data Then _report.AddTextSection("No answers provided", Nothing, RalnoRo.Reporting.Constants.AlignmentH.Left, RalnoRo.Reporting.Constants.AbstractBorderType.BoxBorderType, False, False, Nothing, Nothing, Nothing, False, False, False, 0, Nothing, RalnoRo.Reporting.Constants.SpacerType.Vertical)
      ' Final spacer, added on every path that passed the screen check.
      _report.AddVerticalSpacerSection(1, Nothing, False)
    End Sub

  End Class

End Namespace
