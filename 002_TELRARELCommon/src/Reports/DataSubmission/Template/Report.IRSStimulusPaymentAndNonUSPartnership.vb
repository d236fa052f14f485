' Builds parts of a data-submission report for one tax return: an IRS stimulus payment block, a
' non-US partnership block, and two heading-only sections for ownership interest and company
' ownership. Each method first looks up a question screen or question set for the return and
' returns without touching the report when that lookup is empty, so no heading is left without
' content. Otherwise it appends a heading and then one non-breaking section for each stored answer
' that has a value. All the methods read the class's shared fields (_taxReturnID, _clientID,
' _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID) and append to the shared
' _report, so the order in which the caller invokes them decides the order of the printed
' sections. Any failed lookup throws CacheItemException instead of producing partial output.
Imports TELRAREL.Common.Helpers.Extensions.IReportExtensions

Namespace Reports.DataSubmission.Template

  Partial Public Class Report
    Implements RalnoRo.Reporting.Interfaces.IReport


    ''' <summary>
    ''' Renders the stimulus payment answers from a single data row. Each non-null column becomes
    ''' its own section: a screen-control caption fetched by ID, followed by the answer. Y/N columns
    ''' are resolved to their display name through YNAnswer, and amount columns are printed with a
    ''' number pattern. The blocks run in a fixed order (first payment, its amount, second payment,
    ''' its amount, third payment, its amount, notice 1444), and that order is the print order.
    ''' </summary>
    Private Sub TaxReturn_IRSStimulusPayment()

      ' Becomes True as soon as any column produces a section; it stays False when the row exists
      ' but every column is null, which leads to the "No answers provided" line.
      Dim answered As Boolean = False

      ' The question screen with answer spec 92 acts as a gate. If the return has no such screen,
      ' the method emits nothing at all, not even the heading below.
      Dim cihead = Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(AnswerSpecID:=92, TaxReturnID:=_taxReturnID)
      If Not cihead.Success Then Throw New Structures.CacheItemException(cihead)
      ' The exit happens before the heading is added, so a return without this screen leaves no
      ' empty block in the report.
      If cihead.IsEmpty Then Exit Sub

      _report.AddTextSection("IRS Stimulus Payments", Nothing,
                     RalnoRo.Reporting.Constants.AlignmentH.Left,
                     RalnoRo.Reporting.Constants.AbstractBorderType.Top, True, False, 10,
                     System.Drawing.Color.Black, System.Drawing.Color.LightGray, False, False, False, 0, Nothing,
                     RalnoRo.Reporting.Constants.SpacerType.Section)

      ' Once the screen exists, exactly one stimulus row is expected. A failed read, or zero or
      ' several rows, throws, and the single-row case passes True to the exception.
      Dim ci = Helpers.RENNONOR.DataLayer.TaxReturn_IRSStimulusPayment.Get(TaxReturnID:=_taxReturnID)
      If Not ci.Success Then Throw New Structures.CacheItemException(ci)
      If Not ci.IsSingleRow Then Throw New Structures.CacheItemException(ci, True)

      ' Caption 42415 with the first-payment Y/N answer; the stored answer ID is printed through
      ' its YNAnswer name, never as a raw number.
      If ci.Data.Rows(0).Field(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_IRSStimulusPayment.Fields.IRSSTIMULUSPAYMENTYNANSWERID).HasValue Then
        Dim sec As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, RalnoRo.Reporting.Constants.AlignmentH.Left, RalnoRo.Reporting.Constants.AbstractBorderType.Top, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
        answered = True
        sec.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(42415, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True))
        ' Looks up the answer row by the stored ID; an ID with no matching row, or with several,
        ' throws rather than printing a blank.
        Dim cii = Helpers.RENNONOR.DataLayer.YNAnswer.Get(False, ci.Data.Rows(0).Field(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_IRSStimulusPayment.Fields.IRSSTIMULUSPAYMENTYNANSWERID), False)
        If Not cii.Success Then Throw New Structures.CacheItemException(cii)
        If Not cii.IsSingleRow Then Throw New Structures.CacheItemException(cii, True)
        sec.AddParagraph(cii.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True)
        _report.AddSection(sec, RalnoRo.Reporting.Constants.SpacerType.Section)
      End If

      ' Caption 42417 with the first payment amount; a zero amount still has a value and is
      ' printed, and only null skips the block.
      If ci.Data.Rows(0).Field(Of Decimal?)(TELRAREL.Common.DAL.Silos.TaxReturn_IRSStimulusPayment.Fields.IRSSTIMULUSPAYMENTAMT).HasValue Then
        Dim sec As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, RalnoRo.Reporting.Constants.AlignmentH.Left, RalnoRo.Reporting.Constants.AbstractBorderType.Top, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
        answered = True
        sec.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(42417, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True))
        ' The HasValue test above guarantees that Value does not throw. The number goes in as text
        ' alongside the pattern ###,0.00, which means group separators and two decimals, for
        ' example 1234.5 shown as 1,234.50.
        sec.AddParagraph(CStr(ci.Data.Rows(0).Field(Of Decimal?)(TELRAREL.Common.DAL.Silos.TaxReturn_IRSStimulusPayment.Fields.IRSSTIMULUSPAYMENTAMT).Value), True, Nothing, "{0:###,0.00}", True)
        _report.AddSection(sec, RalnoRo.Reporting.Constants.SpacerType.Section)
      End If

      ' Second payment Y/N answer under caption 42414, resolved the same way as the first.
      If ci.Data.Rows(0).Field(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_IRSStimulusPayment.Fields.IRSSTIMULUS2NDPAYMENTYNANSWERID).HasValue Then
        Dim sec As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, RalnoRo.Reporting.Constants.AlignmentH.Left, RalnoRo.Reporting.Constants.AbstractBorderType.Top, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
        answered = True
        sec.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(42414, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True))
        Dim cii = Helpers.RENNONOR.DataLayer.YNAnswer.Get(False, ci.Data.Rows(0).Field(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_IRSStimulusPayment.Fields.IRSSTIMULUS2NDPAYMENTYNANSWERID), False)
        If Not cii.Success Then Throw New Structures.CacheItemException(cii)
        If Not cii.IsSingleRow Then Throw New Structures.CacheItemException(cii, True)
        sec.AddParagraph(cii.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True)
        _report.AddSection(sec, RalnoRo.Reporting.Constants.SpacerType.Section)
      End If

      ' Second payment amount under caption 42416; the HasValue guard and the pattern work the
      ' same as for the first amount.
      If ci.Data.Rows(0).Field(Of Decimal?)(TELRAREL.Common.DAL.Silos.TaxReturn_IRSStimulusPayment.Fields.IRSSTIMULUS2NDPAYMENTAMT).HasValue Then
        Dim sec As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, RalnoRo.Reporting.Constants.AlignmentH.Left, RalnoRo.Reporting.Constants.AbstractBorderType.Top, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
        answered = True
        sec.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(42416, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True))
        sec.AddParagraph(CStr(ci.Data.Rows(0).Field(Of Decimal?)(TELRAREL.Common.DAL.Silos.TaxReturn_IRSStimulusPayment.Fields.IRSSTIMULUS2NDPAYMENTAMT).Value), True, Nothing, "{0:###,0.00}", True)
        _report.AddSection(sec, RalnoRo.Reporting.Constants.SpacerType.Section)
      End If

      ' Third payment Y/N answer under caption 48300.
      If ci.Data.Rows(0).Field(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_IRSStimulusPayment.Fields.IRSSTIMULUS3RDPAYMENTYNANSWERID).HasValue Then
        Dim sec As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, RalnoRo.Reporting.Constants.AlignmentH.Left, RalnoRo.Reporting.Constants.AbstractBorderType.Top, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
        answered = True
        sec.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(48300, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True))
        Dim cii = Helpers.RENNONOR.DataLayer.YNAnswer.Get(False, ci.Data.Rows(0).Field(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_IRSStimulusPayment.Fields.IRSSTIMULUS3RDPAYMENTYNANSWERID), False)
        If Not cii.Success Then Throw New Structures.CacheItemException(cii)
        If Not cii.IsSingleRow Then Throw New Structures.CacheItemException(cii, True)
        sec.AddParagraph(cii.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True)
        _report.AddSection(sec, RalnoRo.Reporting.Constants.SpacerType.Section)
      End If

      ' Third payment amount under caption 48299.
      If ci.Data.Rows(0).Field(Of Decimal?)(TELRAREL.Common.DAL.Silos.TaxReturn_IRSStimulusPayment.Fields.IRSSTIMULUS3RDPAYMENTAMT).HasValue Then
        Dim sec As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, RalnoRo.Reporting.Constants.AlignmentH.Left, RalnoRo.Reporting.Constants.AbstractBorderType.Top, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
        answered = True
        sec.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(48299, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True))
        sec.AddParagraph(CStr(ci.Data.Rows(0).Field(Of Decimal?)(TELRAREL.Common.DAL.Silos.TaxReturn_IRSStimulusPayment.Fields.IRSSTIMULUS3RDPAYMENTAMT).Value), True, Nothing, "{0:###,0.00}", True)
        _report.AddSection(sec, RalnoRo.Reporting.Constants.SpacerType.Section)
      End If

      ' Notice 1444 Y/N answer under caption 42413, the last of the seven columns checked.
      If ci.Data.Rows(0).Field(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_IRSStimulusPayment.Fields.IRSNOTICE1444YNANSWERID).HasValue Then
        Dim sec As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, RalnoRo.Reporting.Constants.AlignmentH.Left, RalnoRo.Reporting.Constants.AbstractBorderType.Top, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
        answered = True
        sec.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(42413, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True))
        Dim cii = Helpers.RENNONOR.DataLayer.YNAnswer.Get(False, ci.Data.Rows(0).Field(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_IRSStimulusPayment.Fields.IRSNOTICE1444YNANSWERID), False)
        If Not cii.Success Then Throw New Structures.CacheItemException(cii)
        If Not cii.IsSingleRow Then Throw New Structures.CacheItemException(cii, True)
        sec.AddParagraph(cii.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True)
        _report.AddSection(sec, RalnoRo.Reporting.Constants.SpacerType.Section)
      End If

      ' The view-cell caption 38233 is added every time the screen exists, after all answer
      ' sections and before the possible "No answers provided" line, whether or not any answer was
      ' printed.
      _report.AddTextSection(Helpers.CaptionHelper.GetViewCellCaption(38233, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), Nothing,
                             RalnoRo.Reporting.Constants.AlignmentH.Left,
                             RalnoRo.Reporting.Constants.AbstractBorderType.Top, False, False, 10,
                             Nothing, Nothing, True, False, False, 0, Nothing,
                             RalnoRo.Reporting.Constants.SpacerType.Section)

      ' Reached only when all seven columns were null.
      If Not answered Then
        _report.AddTextSection("No answers provided", Nothing,
                               RalnoRo.Reporting.Constants.AlignmentH.Left,
                               RalnoRo.Reporting.Constants.AbstractBorderType.Top, False, False, Nothing,
                               Nothing, Nothing, False, False, False, 0, Nothing,
                               RalnoRo.Reporting.Constants.SpacerType.Section)
      End If

      ' A one-unit spacer closes the block and separates it from whatever the caller adds next.
      _report.AddVerticalSpacerSection(1)
    End Sub

    ''' <summary>
    ''' Adds only a centered "Ownership Interest" heading, with no answers, and only when the
    ''' question set lookup for this return, with 7 as its last argument, returns rows.
    ''' </summary>
    Private Sub OwnershipInterestGroupSection()

      Dim cihead = Helpers.RENNONOR.DataLayer.TaxReturn_QuestionSet.Get(Nothing, _taxReturnID, False, True, 7)
      ' A failed lookup throws; an empty result simply skips the heading.
      If Not cihead.Success Then Throw New Structures.CacheItemException(cihead)
      If cihead.IsEmpty Then Exit Sub

      _report.AddTextSection("Ownership Interest", 1000,
                              RalnoRo.Reporting.Constants.AlignmentH.Center,
                              RalnoRo.Reporting.Constants.AbstractBorderType.Top, True, False, 30,
                              Nothing, Nothing, False, True, True, 0, Nothing,
                              RalnoRo.Reporting.Constants.SpacerType.Section)
    End Sub

    ''' <summary>
    ''' Adds a bookmark and a heading for question set 70 when the return has that set; nothing else
    ''' is rendered here.
    ''' </summary>
    Private Sub CompanyOwnershipSection()

      Dim cihead = Helpers.RENNONOR.DataLayer.TaxReturn_QuestionSet.Get(70, _taxReturnID, False, True)
      If Not cihead.Success Then Throw New Structures.CacheItemException(cihead)
      If cihead.IsEmpty Then Exit Sub

      ' The bookmark is added directly ahead of the heading text and uses the same label.
      _report.AddBookmarkSection("Company Ownership")
      _report.AddTextSection("Company Ownership", Nothing,
                             RalnoRo.Reporting.Constants.AlignmentH.Left,
                             RalnoRo.Reporting.Constants.AbstractBorderType.Top, True, False, 13,
                             System.Drawing.Color.Black, System.Drawing.Color.DarkGray, False, False, False, 0, Nothing,
                             RalnoRo.Reporting.Constants.SpacerType.Section)
    End Sub

    ''' <summary>
    ''' Renders the non-US partnership answers with the same gate, heading and per-answer pattern as
    ''' the stimulus block. The gate is the question screen with answer spec 24, and there are two
    ''' fields: a Y/N answer and free-text notes.
    ''' </summary>
    Private Sub TaxReturn_NonUSPartnership()

      Dim answered As Boolean = False

      Dim cihead = Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(AnswerSpecID:=24, TaxReturnID:=_taxReturnID)
      If Not cihead.Success Then Throw New Structures.CacheItemException(cihead)
      If cihead.IsEmpty Then Exit Sub

      _report.AddTextSection("Non-US Partnerships", Nothing,
                      RalnoRo.Reporting.Constants.AlignmentH.Left,
                      RalnoRo.Reporting.Constants.AbstractBorderType.Top, True, False, 10,
                      System.Drawing.Color.Black, System.Drawing.Color.LightGray, False, False, False, 0, Nothing,
                      RalnoRo.Reporting.Constants.SpacerType.Section)

      ' A single partnership row is required once the screen exists; a failed read, or zero or
      ' several rows, throws.
      Dim ci = Helpers.RENNONOR.DataLayer.TaxReturn_NonUSPartnership.Get(TaxReturnID:=_taxReturnID)
      If Not ci.Success Then Throw New Structures.CacheItemException(ci)
      If Not ci.IsSingleRow Then Throw New Structures.CacheItemException(ci, True)

      ' Caption 36890 with the Y/N answer, resolved to its display name through YNAnswer.
      If ci.Data.Rows(0).Field(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_NonUSPartnership.Fields.NONUSPARTNERSHIPYNANSWERID).HasValue Then
        Dim sec As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, RalnoRo.Reporting.Constants.AlignmentH.Left, RalnoRo.Reporting.Constants.AbstractBorderType.Top, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
        answered = True
        sec.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(36890, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True))
        Dim cii = Helpers.RENNONOR.DataLayer.YNAnswer.Get(False, ci.Data.Rows(0).Field(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_NonUSPartnership.Fields.NONUSPARTNERSHIPYNANSWERID), False)
        If Not cii.Success Then Throw New Structures.CacheItemException(cii)
        If Not cii.IsSingleRow Then Throw New Structures.CacheItemException(cii, True)
        sec.AddParagraph(cii.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True)
        _report.AddSection(sec, RalnoRo.Reporting.Constants.SpacerType.Section)
      End If

      ' Only Nothing (a null column) skips the notes. An empty string is not Nothing, so it still
      ' sets answered and prints the caption above an empty paragraph.
      If ci.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.TaxReturn_NonUSPartnership.Fields.NONUSPARTNERSHIPNOTES) IsNot Nothing Then
        Dim sec As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType, RalnoRo.Reporting.Constants.AlignmentH.Left, RalnoRo.Reporting.Constants.AbstractBorderType.Top, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
        answered = True
        ' Caption 36889 labels the notes, which are printed as stored, with no formatting pattern.
        sec.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(36889, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True))
        sec.AddParagraph(ci.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.TaxReturn_NonUSPartnership.Fields.NONUSPARTNERSHIPNOTES), True)
        _report.AddSection(sec, RalnoRo.Reporting.Constants.SpacerType.Section)
      End If

      ' Reached only when the Y/N answer is null and the notes are Nothing.
      If Not answered Then
        _report.AddTextSection("No answers provided", Nothing,
                               RalnoRo.Reporting.Constants.AlignmentH.Left,
                               RalnoRo.Reporting.Constants.AbstractBorderType.Top, False, False, Nothing,
                               Nothing, Nothing, False, False, False, 0, Nothing,
                               RalnoRo.Reporting.Constants.SpacerType.Section)
      End If

      ' A one-unit spacer closes the partnership block, as at the end of the stimulus block.
      _report.AddVerticalSpacerSection(1)
    End Sub

  End Class

End Namespace
