' Adds the other info, consent and terms-of-business blocks of a data-submission report to the
' shared _report object. Each block first queries a question screen or question set for
' _taxReturnID. A failed lookup throws CacheItemException, and an empty result adds nothing. Other
' info and terms consent then load one answer row and add a NonBreakingTextSection for each
' non-null answer, holding a caption and the answer text. Stored yes/no answer IDs are turned into
' display names by a second lookup, and captions are built from the class fields _clientID,
' _taxReturnTypeID, _taxYear, _inclSpouse_IsYes and _workflowTypeID.
Option Strict On

Imports System.Drawing
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Structures
Imports TELRAREL.Common.DAL.Framework

Namespace Reports.DataSubmission.Template
  Partial Public Class Report
    Implements IReport

    ''' <summary>
    ''' Writes the other info block only when the screen 44 lookup for this return has rows, so
    ''' returns without that screen get no heading and no spacer.
    ''' </summary>
    Private Sub TaxReturn_OtherInfo()
      Dim cache = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(pk:=Nothing, taxReturnID:=_taxReturnID, screenID:=44)
      ' A failed lookup is not skipped; the exception leaves this method before anything is added
      ' to the report.
      If cache.Success = False Then
        Throw New CacheItemException(cache, False)
      Else
        If cache.IsEmpty = False Then
          _report.AddTextSection("Other Info", , , , True, , 10, Color.Black, Color.LightGray)

          Dim drTaxReturn_OtherInfo = RENNONOR.DataLayer.TaxReturn_OtherInfo.Get(taxReturnID:=_taxReturnID)
          If drTaxReturn_OtherInfo.Success = False Then
            Throw New CacheItemException(drTaxReturn_OtherInfo, False)
          ElseIf drTaxReturn_OtherInfo.IsSingleRow = False Then
            Throw New CacheItemException(drTaxReturn_OtherInfo, True, False)
          Else
            ' Starts False, and each of the three optional answers below sets it to True; it
            ' decides whether the placeholder line is written.
            Dim hasBeenProvided As Boolean

            ' A null column skips both the caption and the answer, so an unanswered question
            ' leaves no trace apart from its effect on the placeholder.
            If drTaxReturn_OtherInfo.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_OtherInfo.Fields.OTHERINFOYNANSWERID) Is Nothing = False Then
              ' The caption and the answer go into one section, which is added to the report only
              ' after both paragraphs are built.
              Dim otherInfoAnswerSection As New NonBreakingTextSection(_report.PageType)
              With otherInfoAnswerSection
                hasBeenProvided = True

                .AddParagraph(CaptionHelper.GetScreenControlCaption(controlID:=36905,
                                                                    clientID:=_clientID,
                                                                    taxReturnTypeID:=_taxReturnTypeID,
                                                                    taxYear:=_taxYear,
                                                                    inclSpouse_IsYes:=_inclSpouse_IsYes,
                                                                    workflowTypeID:=_workflowTypeID,
                                                                    showUserCaption:=True))

                ' The column holds a key, not text; the displayed value is the YNANSWERNAME of the
                ' matching YNAnswer row, which must be a single row or this throws.
                Dim drYNAnswer = RENNONOR.DataLayer.YNAnswer.Get(pk:=drTaxReturn_OtherInfo.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_OtherInfo.Fields.OTHERINFOYNANSWERID))
                If drYNAnswer.Success = False Then
                  Throw New CacheItemException(drYNAnswer, False)
                ElseIf drYNAnswer.IsSingleRow = False Then
                  Throw New CacheItemException(drYNAnswer, True, False)
                Else
                  .AddParagraph(paragraph:=drYNAnswer.Data.Rows(0).Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), useValueAsFlag:=True)
                End If

                ' Added only after the answer lookup succeeds, so a throw above leaves the heading
                ' in the report without this section.
                _report.AddSection(otherInfoAnswerSection)
              End With
            End If

            ' Only Nothing skips this block; any non-null text counts as provided and is printed
            ' as it is stored.
            If drTaxReturn_OtherInfo.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_OtherInfo.Fields.OTHERINFOTEXT) Is Nothing = False Then
              Dim otherInfoTextSection As New NonBreakingTextSection(_report.PageType)
              With otherInfoTextSection
                hasBeenProvided = True

                .AddParagraph(CaptionHelper.GetScreenControlCaption(controlID:=36904,
                                                                    clientID:=_clientID,
                                                                    taxReturnTypeID:=_taxReturnTypeID,
                                                                    taxYear:=_taxYear,
                                                                    inclSpouse_IsYes:=_inclSpouse_IsYes,
                                                                    workflowTypeID:=_workflowTypeID,
                                                                    showUserCaption:=True))
                .AddParagraph(drTaxReturn_OtherInfo.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_OtherInfo.Fields.OTHERINFOTEXT), useValueAsFlag:=True)
                _report.AddSection(otherInfoTextSection)
              End With
            End If

            ' Same pattern as the first answer, but the caption comes from a named ControlID
            ' constant rather than a literal control ID.
            If drTaxReturn_OtherInfo.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_OtherInfo.Fields.OTHERFILEYNANSWERID) Is Nothing = False Then
              Dim otherFileAnswerSection As New NonBreakingTextSection(_report.PageType)
              With otherFileAnswerSection
                hasBeenProvided = True

                .AddParagraph(CaptionHelper.GetScreenControlCaption(controlID:=ControlID.OtherInfo_OtherInfo_45702,
                                                               clientID:=_clientID,
                                                               taxReturnTypeID:=_taxReturnTypeID,
                                                               taxYear:=_taxYear,
                                                               inclSpouse_IsYes:=_inclSpouse_IsYes,
                                                               workflowTypeID:=_workflowTypeID,
                                                               showUserCaption:=True))

                Dim drYNAnswer = RENNONOR.DataLayer.YNAnswer.Get(pk:=drTaxReturn_OtherInfo.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_OtherInfo.Fields.OTHERFILEYNANSWERID))
                If drYNAnswer.Success = False Then
                  Throw New CacheItemException(drYNAnswer, False)
                ElseIf drYNAnswer.IsSingleRow = False Then
                  Throw New CacheItemException(drYNAnswer, True, False)
                Else
                  .AddParagraph(paragraph:=drYNAnswer.Data.Rows(0).Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), useValueAsFlag:=True)
                End If

                _report.AddSection(otherFileAnswerSection)
              End With
            End If

            ' The placeholder appears only when all three answer columns were null, so the heading
            ' never stands alone.
            If hasBeenProvided = False Then
              _report.AddTextSection("No answers provided")
            End If

            ' The spacer is added whether or not any answers were found, which separates this
            ' block from whatever the report adds next.
            _report.AddVerticalSpacerSection(1)
          End If
        End If
      End If
    End Sub

    ''' <summary>
    ''' Adds a right-aligned "Consent" heading, and nothing else, when the question set lookup with
    ''' 11 as its fifth argument returns rows.
    ''' </summary>
    Private Sub ConsentGroupSection()

      Dim cache = RENNONOR.DataLayer.TaxReturn_QuestionSet.Get(Nothing, _taxReturnID, False, True, 11, Nothing)

      ' The lookup failure is checked before emptiness, so a failed query throws instead of
      ' silently omitting the heading.
      If cache.Success = False Then
        Throw New CacheItemException(cache, False)
      ElseIf cache.IsEmpty = False Then
        _report.AddTextSection("Consent", 1000, AlignmentH.Right, , True, , 30, , , , True, True)
      End If

    End Sub

    ''' <summary>
    ''' Adds a "Consent" bookmark and then a heading when the question set lookup with 23 as its
    ''' first argument returns rows.
    ''' </summary>
    Private Sub ConsentSection()
      Dim cache = RENNONOR.DataLayer.TaxReturn_QuestionSet.Get(23, _taxReturnID, False, True, Nothing, Nothing)

      If cache.Success = False Then
        Throw New CacheItemException(cache, False)
      ElseIf cache.IsEmpty = False Then
        ' The bookmark is added before the heading text, so it sits directly ahead of the heading
        ' it refers to.
        _report.AddBookmarkSection("Consent")

        _report.AddTextSection("Consent", , , , True, , 13, Color.Black, Color.DarkGray)
      End If
    End Sub

    ''' <summary>
    ''' Builds the terms-of-business block with the same checks as TaxReturn_OtherInfo, using screen
    ''' 151 and a single optional answer.
    ''' </summary>
    Private Sub TaxReturn_TermsConsent()
      Dim cache = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(pk:=Nothing, taxReturnID:=_taxReturnID, screenID:=151)
      If cache.Success = False Then
        Throw New CacheItemException(cache, False)
      Else
        If cache.IsEmpty = False Then
          _report.AddTextSection("Terms of Business & Privacy", , , , True, , 10, Color.Black, Color.LightGray)

          ' As with other info, the terms row must exist exactly once, since the answer is read
          ' from Rows(0).
          Dim drTaxReturn_TermsConsent = RENNONOR.DataLayer.TaxReturn_TermsConsent.Get(taxReturnID:=_taxReturnID)
          If drTaxReturn_TermsConsent.Success = False Then
            Throw New CacheItemException(drTaxReturn_TermsConsent, False)
          ElseIf drTaxReturn_TermsConsent.IsSingleRow = False Then
            Throw New CacheItemException(drTaxReturn_TermsConsent, True, False)
          Else
            Dim hasBeenProvided As Boolean

            ' These five captions are printed whenever the row exists, whatever the stored answer.
            ' They come from GetViewCellCaption rather than GetScreenControlCaption, and each is
            ' added as its own text section.
            _report.AddTextSection(CaptionHelper.GetViewCellCaption(ControlID.TermsOfBusiness_TermsConsent_46702,
                                                                    clientID:=_clientID, taxReturnTypeID:=_taxReturnTypeID, taxYear:=_taxYear, inclSpouse_IsYes:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID,
                                                                    showUserCaption:=True),
                                   , , , , , 10, , , True)
            _report.AddTextSection(CaptionHelper.GetViewCellCaption(ControlID.TermsOfBusiness_TermsConsent_46719,
                                                                    clientID:=_clientID, taxReturnTypeID:=_taxReturnTypeID, taxYear:=_taxYear, inclSpouse_IsYes:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID,
                                                                    showUserCaption:=True),
                                   , , , , , 10, , , True)
            _report.AddTextSection(CaptionHelper.GetViewCellCaption(ControlID.TermsOfBusiness_TermsConsent_46720,
                                                                    clientID:=_clientID, taxReturnTypeID:=_taxReturnTypeID, taxYear:=_taxYear, inclSpouse_IsYes:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID,
                                                                    showUserCaption:=True),
                                   , , , , , 10, , , True)
            _report.AddTextSection(CaptionHelper.GetViewCellCaption(ControlID.TermsOfBusiness_TermsConsent_46721,
                                                                    clientID:=_clientID, taxReturnTypeID:=_taxReturnTypeID, taxYear:=_taxYear, inclSpouse_IsYes:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID,
                                                                    showUserCaption:=True),
                                   , , , , , 10, , , True)
            _report.AddTextSection(CaptionHelper.GetViewCellCaption(ControlID.TermsOfBusiness_TermsConsent_46722,
                                                                    clientID:=_clientID, taxReturnTypeID:=_taxReturnTypeID, taxYear:=_taxYear, inclSpouse_IsYes:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID,
                                                                    showUserCaption:=True),
                                   , , , , , 10, , , True)


            ' Only this answer sets hasBeenProvided; the five captions above do not, so a null
            ' answer still produces the placeholder beneath them.
            If drTaxReturn_TermsConsent.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_TermsConsent.Fields.TERMSCONSENTYNANSWERID) Is Nothing = False Then
              Dim termsConsentAnswerSection As New NonBreakingTextSection(_report.PageType)
              With termsConsentAnswerSection
                hasBeenProvided = True

                .AddParagraph(CaptionHelper.GetScreenControlCaption(controlID:=ControlID.TermsOfBusiness_TermsConsent_48669,
                                                               clientID:=_clientID,
                                                               taxReturnTypeID:=_taxReturnTypeID,
                                                               taxYear:=_taxYear,
                                                               inclSpouse_IsYes:=_inclSpouse_IsYes,
                                                               workflowTypeID:=_workflowTypeID,
                                                               showUserCaption:=True))

                ' The stored answer key is resolved to its display name, and the lookup must
                ' return one row or this throws.
                Dim drYNAnswer = RENNONOR.DataLayer.YNAnswer.Get(pk:=drTaxReturn_TermsConsent.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_TermsConsent.Fields.TERMSCONSENTYNANSWERID))
                If drYNAnswer.Success = False Then
                  Throw New CacheItemException(drYNAnswer, False)
                ElseIf drYNAnswer.IsSingleRow = False Then
                  Throw New CacheItemException(drYNAnswer, True, False)
                Else
                  .AddParagraph(paragraph:=drYNAnswer.Data.Rows(0).Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), useValueAsFlag:=True)
                End If

                ' The caption and answer are added together as one section after the lookup
                ' succeeds.
                _report.AddSection(termsConsentAnswerSection)
              End With
            End If

            ' With a single optional answer, the placeholder is written exactly when
            ' TERMSCONSENTYNANSWERID is null.
            If hasBeenProvided = False Then
              _report.AddTextSection("No answers provided")
            End If

            ' As in the other info block, the spacer closes the block in every case that reaches
            ' this point.
            _report.AddVerticalSpacerSection(1)
          End If
        End If
      End If
    End Sub

  End Class
End Namespace
