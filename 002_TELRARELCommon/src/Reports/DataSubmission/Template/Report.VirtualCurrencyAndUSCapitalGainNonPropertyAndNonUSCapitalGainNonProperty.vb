' Adds three question-screen blocks to the data-submission report held in _report, and each block
' is built the same way. It looks up whether the tax return has an entry for one question screen,
' and only then adds a heading, loads the single detail row for that return and renders its
' recorded answers. Yes/no answers are stored as IDs and turned into display names by a second
' YNAnswer lookup. Captions come from CaptionHelper, using the client, return type, year, spouse
' and workflow fields shared across the partial class. Each block tracks whether it rendered an
' answer, falls back to "No answers provided" when it did not, ends with a vertical spacer, and
' throws CacheItemException on any failed or wrongly sized lookup.
Namespace Reports.DataSubmission.Template
Partial Public Class Report
  Implements RalnoRo.Reporting.Interfaces.IReport

  ''' <summary>
  ''' Renders the virtual currency block from the question screen with ID 90 and its detail row,
  ''' showing a yes/no answer and a notes text, each only when a value is stored.
  ''' </summary>
  Private Sub TaxReturn_VirtualCurrency()
    Dim trqs As TELRAREL.Common.DAL.Framework.CacheItem = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(_taxReturnID:=_taxReturnID, _screenID:=90)
    ' A failed lookup throws, while a successful lookup with no rows skips everything below, so a
    ' return with no entry for this screen gets no heading, no fallback text and no spacer.
    If Not trqs.Success Then Throw New TELRAREL.Common.Structures.CacheItemException(trqs, False, False)
    If Not trqs.IsEmpty Then
      'REPORTING EDIT START
      'TITLE
      _report.AddTextSection("Virtual Currency", , , , True, , 10, System.Drawing.Color.Black, System.Drawing.Color.LightGray)
      'REPORTING EDIT END
      Dim bubCapturedOne As Boolean = False

      ' Rows(0) is read below without further checks, and Field(Of Integer?) and Field(Of String)
      ' map a database null to Nothing, which is what decides whether each answer section appears.
      Dim trvc As DAL.Framework.CacheItem = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_VirtualCurrency.Get(_taxReturnID)
      If Not trvc.Success Then Throw New TELRAREL.Common.Structures.CacheItemException(trvc, False, False)
      ' The heading is already in _report when this throws. The second CacheItemException argument
      ' is True for the wrong-row-count case and False for a failed load, the same pattern used
      ' throughout this file.
      If Not trvc.IsSingleRow Then Throw New TELRAREL.Common.Structures.CacheItemException(trvc, True, False)
      '5
      If trvc.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_VirtualCurrency.Fields.VIRTUALCURRENCYYNANSWERID).HasValue Then
        'REPORTING EDIT START
        Dim bub As New RalnoRo.Reporting.Sections.NonBreakingTextSection(reportPageType:=_report.PageType)
        ' The flag is what later suppresses the "No answers provided" line, so every branch that
        ' adds an answer section must set it.
        bubCapturedOne = True
        'REPORTING EDIT END

        'REPORTING EDIT START
        bub.AddParagraph(text:=TELRAREL.Common.Helpers.CaptionHelper.GetScreenControlCaption(37655,
                                                                                          _clientID,
                                                                                          _taxReturnTypeID,
                                                                                          _taxYear,
                                                                                          _inclSpouse_IsYes,
                                                                                          _workflowTypeID,
                                                                                          True))
        ' The stored ID is resolved through a separate YNAnswer lookup that must also return
        ' exactly one row, and the report prints the name from that row, not the ID.
        Dim ynAnswer As DAL.Framework.CacheItem = TELRAREL.Common.Helpers.RENNONOR.DataLayer.YNAnswer.Get(ynAnswerID:=trvc.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_VirtualCurrency.Fields.VIRTUALCURRENCYYNANSWERID))
        If Not ynAnswer.Success Then Throw New TELRAREL.Common.Structures.CacheItemException(ynAnswer, False, False)
        If Not ynAnswer.IsSingleRow Then Throw New TELRAREL.Common.Structures.CacheItemException(ynAnswer, True, False)
        ' Answer paragraphs pass True as a second argument, while caption paragraphs are added
        ' through the named text argument without it.
        bub.AddParagraph(ynAnswer.Data.Rows(0).Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True)
        ' Caption and answer sit in one NonBreakingTextSection added after the lookup succeeded,
        ' so a thrown lookup leaves no half-filled section in _report.
        _report.AddSection(section:=bub)
        'REPORTING EDIT END
      End If
      '6
      If trvc.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_VirtualCurrency.Fields.VIRTUALCURRENCYNOTES) IsNot Nothing Then
        'REPORTING EDIT START
        Dim bug As New RalnoRo.Reporting.Sections.NonBreakingTextSection(reportPageType:=_report.PageType)
        bubCapturedOne = True
        'REPORTING EDIT END

        'REPORTING EDIT START
        bug.AddParagraph(text:=TELRAREL.Common.Helpers.CaptionHelper.GetScreenControlCaption(37654,
                                                                                          _clientID,
                                                                                          _taxReturnTypeID,
                                                                                          _taxYear,
                                                                                          _inclSpouse_IsYes,
                                                                                          _workflowTypeID,
                                                                                          True))
        ' Notes are printed exactly as stored with no further lookup, and only a Nothing value
        ' skips this section.
        bug.AddParagraph(trvc.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturn_VirtualCurrency.Fields.VIRTUALCURRENCYNOTES), True)
        _report.AddSection(section:=bug)
        'REPORTING EDIT END
      End If
      'REPORTING EDIT START
      If Not bubCapturedOne Then
        ' For example, a row with a null answer ID and null notes yields the heading, this line
        ' and the spacer, while either value being present suppresses this line.
        _report.AddTextSection(caption:="No answers provided")
      End If
      'REPORTING EDIT END
      'REPORTING EDIT START
      _report.AddVerticalSpacerSection()
      'REPORTING EDIT END
    End If
  End Sub

  ''' <summary>
  ''' Renders the US capital gains block from the question screen with ID 62, with one yes/no answer
  ''' plus two view-cell caption sections that are written whenever the block is shown.
  ''' </summary>
  Private Sub TaxReturn_USCapitalGainNonProperty()
    Dim tusgnp As DAL.Framework.CacheItem = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(_taxReturnID:=_taxReturnID, _screenID:=62)
    If Not tusgnp.Success Then Throw New TELRAREL.Common.Structures.CacheItemException(tusgnp, False, False)
    ' As in the other blocks, an empty screen lookup means no heading, sections or spacer are
    ' added for this return.
    If Not tusgnp.IsEmpty Then
      'REPORTING EDIT START
      'TITLE
      _report.AddTextSection("US Capital Gains", , , , True, , 10, System.Drawing.Color.Black, System.Drawing.Color.LightGray)
      'REPORTING EDIT END
      Dim buaCapturedOne As Boolean = False
      '7
      Dim trcf As DAL.Framework.CacheItem = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USCapitalGainNonProperty.Get(_taxReturnID:=_taxReturnID)
      If Not trcf.Success Then Throw New TELRAREL.Common.Structures.CacheItemException(trcf, False, False)
      ' Exactly one detail row is required because only Rows(0) is read, and the heading has
      ' already been added if this throws.
      If Not trcf.IsSingleRow Then Throw New TELRAREL.Common.Structures.CacheItemException(trcf, True, False)
      '7
      If trcf.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_USCapitalGainNonProperty.Fields.USCAPITALGAINNONPROPERTYYNANSWERID).HasValue Then
        'REPORTING EDIT START
        Dim bua As New RalnoRo.Reporting.Sections.NonBreakingTextSection(reportPageType:=_report.PageType)
        ' Only the yes/no answer sets this flag, and the caption sections added further down do
        ' not change it.
        buaCapturedOne = True
        'REPORTING EDIT END

        'REPORTING EDIT START
        bua.AddParagraph(text:=TELRAREL.Common.Helpers.CaptionHelper.GetScreenControlCaption(36799,
                                                                                          _clientID,
                                                                                          _taxReturnTypeID,
                                                                                          _taxYear,
                                                                                          _inclSpouse_IsYes,
                                                                                          _workflowTypeID,
                                                                                          True))
        ' The answer name is taken from the YNAnswer row, which must be unique for the ID read
        ' from the detail row.
        Dim ynAnswer As DAL.Framework.CacheItem = TELRAREL.Common.Helpers.RENNONOR.DataLayer.YNAnswer.Get(ynAnswerID:=trcf.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_USCapitalGainNonProperty.Fields.USCAPITALGAINNONPROPERTYYNANSWERID))
        If Not ynAnswer.Success Then Throw New TELRAREL.Common.Structures.CacheItemException(ynAnswer, False, False)
        If Not ynAnswer.IsSingleRow Then Throw New TELRAREL.Common.Structures.CacheItemException(ynAnswer, True, False)
        bua.AddParagraph(ynAnswer.Data.Rows(0).Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True)
        ' The caption and answer pair goes into _report before the view-cell captions, so the
        ' answer always precedes them in the output.
        _report.AddSection(section:=bua)
        'REPORTING EDIT END
      End If
      '8
      'REPORTING EDIT START
      _report.AddTextSection(TELRAREL.Common.Helpers.CaptionHelper.GetViewCellCaption(33853,
                                                                                    _clientID,
                                                                                    _taxReturnTypeID,
                                                                                    _taxYear,
                                                                                    _inclSpouse_IsYes,
                                                                                    _workflowTypeID,
                                                                                    True),
                             , , , , , 10, , , True)
      'REPORTING EDIT END
      '9
      'REPORTING EDIT START
      _report.AddTextSection(TELRAREL.Common.Helpers.CaptionHelper.GetViewCellCaption(33854,
                                                                                    _clientID,
                                                                                    _taxReturnTypeID,
                                                                                    _taxYear,
                                                                                    _inclSpouse_IsYes,
                                                                                    _workflowTypeID,
                                                                                    True),
                             , , , , , 10, , , True)
      'REPORTING EDIT END
      'REPORTING EDIT START
      If Not buaCapturedOne Then
        ' Because the two caption sections are added regardless of the flag, a null answer ID
        ' produces the heading, caption 33853, caption 33854, this line and then the spacer.
        _report.AddTextSection(caption:="No answers provided")
      End If
      'REPORTING EDIT END
      'REPORTING EDIT START
      _report.AddVerticalSpacerSection()
      'REPORTING EDIT END
    End If
  End Sub

  ''' <summary>
  ''' Renders the non-US capital gains block from the question screen with ID 64, with one yes/no
  ''' answer followed by a single view-cell caption section (33855).
  ''' </summary>
  Private Sub TaxReturn_NonUSCapitalGainNonProperty()
    Dim tnusgnp As DAL.Framework.CacheItem = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(_taxReturnID:=_taxReturnID, _screenID:=64)
    If Not tnusgnp.Success Then Throw New TELRAREL.Common.Structures.CacheItemException(tnusgnp, False, False)
    ' An empty result for screen 64 leaves _report untouched by this block.
    If Not tnusgnp.IsEmpty Then
      'REPORTING EDIT START
      'TITLE
      _report.AddTextSection("Non-US Capital Gains", , , , True, , 10, System.Drawing.Color.Black, System.Drawing.Color.LightGray)
      'REPORTING EDIT END
      Dim bucCapturedOne As Boolean = False
      '7
      Dim tnusgnp2 As DAL.Framework.CacheItem = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSCapitalGainNonProperty.Get(_taxReturnID:=_taxReturnID)
      If Not tnusgnp2.Success Then Throw New TELRAREL.Common.Structures.CacheItemException(tnusgnp2, False, False)
      ' tnusgnp2 holds the detail row, and it must be a single row because its Rows(0) value alone
      ' drives whether the answer section appears.
      If Not tnusgnp2.IsSingleRow Then Throw New TELRAREL.Common.Structures.CacheItemException(tnusgnp2, True, False)
      '7
      If tnusgnp2.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_NonUSCapitalGainNonProperty.Fields.NONUSCAPITALGAINNONPROPERTYYNANSWERID).HasValue Then
        'REPORTING EDIT START
        Dim buc As New RalnoRo.Reporting.Sections.NonBreakingTextSection(reportPageType:=_report.PageType)
        bucCapturedOne = True
        'REPORTING EDIT END

        'REPORTING EDIT START
        buc.AddParagraph(text:=TELRAREL.Common.Helpers.CaptionHelper.GetScreenControlCaption(36801,
                                                                                          _clientID,
                                                                                          _taxReturnTypeID,
                                                                                          _taxYear,
                                                                                          _inclSpouse_IsYes,
                                                                                          _workflowTypeID,
                                                                                          True))
        ' The same two-step resolution as in the other blocks applies: the nullable ID from the
        ' detail row is looked up in YNAnswer, and failure or a non-single result throws.
        Dim ynAnswer As DAL.Framework.CacheItem = TELRAREL.Common.Helpers.RENNONOR.DataLayer.YNAnswer.Get(ynAnswerID:=tnusgnp2.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturn_NonUSCapitalGainNonProperty.Fields.NONUSCAPITALGAINNONPROPERTYYNANSWERID))
        If Not ynAnswer.Success Then Throw New TELRAREL.Common.Structures.CacheItemException(ynAnswer, False, False)
        If Not ynAnswer.IsSingleRow Then Throw New TELRAREL.Common.Structures.CacheItemException(ynAnswer, True, False)
        buc.AddParagraph(ynAnswer.Data.Rows(0).Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True)
        ' The section is added only once both caption and answer paragraphs are in place.
        _report.AddSection(section:=buc)
        'REPORTING EDIT END
      End If
      '8
      'REPORTING EDIT START
      _report.AddTextSection(TELRAREL.Common.Helpers.CaptionHelper.GetViewCellCaption(33855,
                                                                                    _clientID,
                                                                                    _taxReturnTypeID,
                                                                                    _taxYear,
                                                                                    _inclSpouse_IsYes,
                                                                                    _workflowTypeID,
                                                                                    True),
                             , , , , , 10, , , True)
      'REPORTING EDIT END
      'REPORTING EDIT START
      If Not bucCapturedOne Then
        ' For example, with a null answer ID the block reads heading, caption 33855, this line and
        ' then the spacer, and with an answer present this line is left out.
        _report.AddTextSection(caption:="No answers provided")
      End If
      'REPORTING EDIT END
      'REPORTING EDIT START
      _report.AddVerticalSpacerSection()
      'REPORTING EDIT END
    End If
  End Sub

End Class
End Namespace
