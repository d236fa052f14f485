' Builds the Non-US Employment part of a tax return's data-submission report by appending sections
' to the report held by the partial Report class. The method first checks whether question screen
' 143 is recorded for the current tax return, and it does nothing more when it is not. When it is,
' it writes a header, loads the single Non-US employment row, and for each filled field adds a
' bordered section that pairs a looked-up caption with the answer or amount. A local flag records
' whether any answer was shown, so that a placeholder can be written when none was, and a vertical
' spacer closes the part.
Option Explicit On
Option Strict On

Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports TELRAREL.Common.Enums


Namespace Reports.DataSubmission.Template

  Partial Public Class Report
    Implements RalnoRo.Reporting.Interfaces.IReport

#Region " Private vars - instance "

    'Private Dim vars


#End Region

#Region " Public SUBs/FUNCTIONs - shared "


#End Region


#Region "2015-09-11 Dates redone"

    ''' <summary>
    ''' Reads the class fields _report, _taxReturnID, _clientID, _taxReturnTypeID, _taxYear,
    ''' _inclSpouse_IsYes and _workflowTypeID, so they must be set before it runs. Any failed or
    ''' wrongly sized lookup throws CacheItemException, and sections already appended stay in the
    ''' report.
    ''' </summary>
    Private Sub TaxReturn_NonUSEmployment()

      Dim cacheItem_QuestionScreen As CacheItem

      ' Fixed screen ID for the Non-US Employment question screen. The lookup below combines it
      ' with the tax return ID.
      Dim screenQuestionID As Int32 = 143 'Non-US Employment
      ' Every answer or amount block sets this to True when it adds a section. It stays False only
      ' when all five optional fields are null.
      Dim hasMatches As Boolean = False

      ' The result of this lookup gates the whole part: the header, captions, answers and spacer
      ' are added only when it returns data.
      cacheItem_QuestionScreen = RENNONOR.DataLayer.
                    TaxReturn_QuestionScreen.
                    Get(Nothing, _taxReturnID, screenQuestionID, Nothing)
      ' A failed lookup aborts report generation rather than being treated as an empty screen.
      If cacheItem_QuestionScreen.Success = False Then
        Throw New CacheItemException(cacheItem_QuestionScreen, False, False)
      End If

      ' An empty result means the screen is not recorded for this return. For example, a return
      ' without screen 143 adds nothing at all to the report.
      If cacheItem_QuestionScreen.IsEmpty = False Then

        ' The header is a literal string rather than a CaptionHelper caption, so it does not vary
        ' by client, year or workflow the way the captions below do.
        _report.AddTextSection("Non-US Employment Income",
                               Nothing,
                               AlignmentH.Left,
                               AbstractBorderType.All,
                               True,
                               False,
                               10,
                               Drawing.Color.Black,
                               Drawing.Color.LightGray,
                               False,
                               False,
                               False,
                               0,
                               Nothing)


        ' One Non-US employment row is expected per tax return. Zero or several rows throw on the
        ' IsSingleRow check below, which guarantees that every later Rows(0) access finds a row.
        Dim cacheItem_TaxReturn = RENNONOR.DataLayer.
                                    TaxReturn_NonUSEmployment.
                                    Get(_taxReturnID, Nothing)
        If cacheItem_TaxReturn.Success = False Then
          Throw New CacheItemException(cacheItem_TaxReturn, False, False)
        End If

        If cacheItem_TaxReturn.IsSingleRow = False Then
          Throw New CacheItemException(cacheItem_TaxReturn, True, False)
        End If

        'Caption
        _report.AddTextSection(CaptionHelper.GetViewCellCaption(34295, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing),
                               Nothing,
                               AlignmentH.Left,
                               AbstractBorderType.All,
                               False,
                               False,
                               10,
                               Nothing,
                               Nothing,
                               True,
                               False,
                               False,
                               0,
                               Nothing)

        'Answer to non-US employment question
        If cacheItem_TaxReturn.Data.Rows(0).Field(Of Int32?)(Silos.TaxReturn_NonUSEmployment.Fields.NONUSEMPLOYMENTYNANSWERID).HasValue = True Then
          ' The caption and its answer share one NonBreakingTextSection, so they are added to the
          ' report as a single section instead of two.
          Dim employerQSSection = New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.All, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
          ' The flag is set before the answer lookup. If that lookup then fails, the method throws
          ' and the flag is never read.
          hasMatches = True
          employerQSSection.AddParagraph(CaptionHelper.GetScreenControlCaption(36764, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)

          ' The stored field is an ID passed to the YNAnswer lookup. The report prints that row's
          ' YNANSWERNAME, not the ID itself.
          Dim cacheItem_YNAnswer = RENNONOR.DataLayer.
                                      YNAnswer.
                                      Get(False, cacheItem_TaxReturn.Data.Rows(0).Field(Of Int32?)(Silos.TaxReturn_NonUSEmployment.Fields.NONUSEMPLOYMENTYNANSWERID), False, Nothing)
          If cacheItem_YNAnswer.Success = False Then
            Throw New CacheItemException(cacheItem_YNAnswer, False, False)
          End If

          ' Like the return row, the answer lookup must yield exactly one row. An ID with no
          ' matching answer throws instead of printing a blank.
          If cacheItem_YNAnswer.IsSingleRow = False Then
            Throw New CacheItemException(cacheItem_YNAnswer, True, False)
          End If
          'Answer
          employerQSSection.AddParagraph(cacheItem_YNAnswer.Data.Rows(0).Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)

          _report.AddSection(employerQSSection)
        End If


        'Caption
        _report.AddTextSection(CaptionHelper.GetViewCellCaption(33843, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing),
                               Nothing,
                               AlignmentH.Left,
                               AbstractBorderType.All,
                               False,
                               False,
                               10,
                               Nothing,
                               Nothing,
                               True,
                               False,
                               False,
                               0,
                               Nothing)


        'Answer to stock option question
        If cacheItem_TaxReturn.Data.Rows(0).Field(Of Int32?)(Silos.TaxReturn_NonUSEmployment.Fields.NONUSEMPLOYMENTSTOCKOPTIONYNANSWERID).HasValue = True Then
          ' This block follows the same pattern as the employer question, for the stock option
          ' answer. The view-cell caption 33843 above is added even when this field is null, so
          ' that caption can appear with no answer beneath it.
          Dim socQSSection = New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.All, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
          hasMatches = True
          socQSSection.AddParagraph(CaptionHelper.GetScreenControlCaption(49751, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)

          Dim cacheItem_YNAnswer = RENNONOR.DataLayer.
                                      YNAnswer.
                                      Get(False, cacheItem_TaxReturn.Data.Rows(0).Field(Of Int32?)(Silos.TaxReturn_NonUSEmployment.Fields.NONUSEMPLOYMENTSTOCKOPTIONYNANSWERID), False, Nothing)
          If cacheItem_YNAnswer.Success = False Then
            Throw New CacheItemException(cacheItem_YNAnswer, False, False)
          End If

          If cacheItem_YNAnswer.IsSingleRow = False Then
            Throw New CacheItemException(cacheItem_YNAnswer, True, False)
          End If
          'Answer
          socQSSection.AddParagraph(cacheItem_YNAnswer.Data.Rows(0).Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)

          _report.AddSection(socQSSection)
        End If

        'SOC file
        If cacheItem_TaxReturn.Data.Rows(0).Field(Of Int32?)(Silos.TaxReturn_NonUSEmployment.Fields.NONUSEMPLOYMENTSTOCKOPTIONFILEYNANSWERID).HasValue = True Then
          ' The stock option file answer uses the same lookup and single-row checks, under
          ' screen-control caption 49750.
          Dim socFileQSSection = New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.All, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
          hasMatches = True
          socFileQSSection.AddParagraph(CaptionHelper.GetScreenControlCaption(49750, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing), False, Nothing, Nothing, False, False)

          Dim cacheItem_YNAnswer = RENNONOR.DataLayer.
                                      YNAnswer.
                                      Get(False, cacheItem_TaxReturn.Data.Rows(0).Field(Of Int32?)(Silos.TaxReturn_NonUSEmployment.Fields.NONUSEMPLOYMENTSTOCKOPTIONFILEYNANSWERID), False, Nothing)
          If cacheItem_YNAnswer.Success = False Then
            Throw New CacheItemException(cacheItem_YNAnswer, False, False)
          End If

          If cacheItem_YNAnswer.IsSingleRow = False Then
            Throw New CacheItemException(cacheItem_YNAnswer, True, False)
          End If
          'Answer
          socFileQSSection.AddParagraph(cacheItem_YNAnswer.Data.Rows(0).Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME), True, Nothing, Nothing, False, False)

          _report.AddSection(socFileQSSection)
        End If

        'Total income
        If cacheItem_TaxReturn.Data.Rows(0).Field(Of Decimal?)(Silos.TaxReturn_NonUSEmployment.Fields.USDTOTALINCOMEAMT).HasValue = True Then
          ' Income and tax are printed from the row directly, with no further lookup. A section
          ' appears only when the nullable Decimal has a value, so a zero amount still produces a
          ' section while a null produces none.
          Dim incomeSection = New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.All, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
          hasMatches = True
          incomeSection.AddParagraph(CaptionHelper.GetScreenControlCaption(47494, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing),
                                     False,
                                     Drawing.Color.Blue,
                                     Nothing,
                                     False,
                                     False)

          ' CStr converts the amount using the current culture before it is passed to AddParagraph
          ' together with the format pattern and the blue colour.
          incomeSection.AddParagraph(CStr(cacheItem_TaxReturn.Data.Rows(0).Field(Of Decimal?)(Silos.TaxReturn_NonUSEmployment.Fields.USDTOTALINCOMEAMT).Value),
                                     True,
                                     Drawing.Color.Blue,
                                     "{0:###,0.00}",
                                     True,
                                     False)
          _report.AddSection(incomeSection)
        End If
        'Total tax
        If cacheItem_TaxReturn.Data.Rows(0).Field(Of Decimal?)(Silos.TaxReturn_NonUSEmployment.Fields.USDTOTALTAXAMT).HasValue = True Then
          ' Mirrors the income block for total tax, under screen-control caption 47495.
          Dim taxSection = New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.All, False, False, Nothing, Nothing, Nothing, False, False, 0, Nothing)
          hasMatches = True
          taxSection.AddParagraph(CaptionHelper.GetScreenControlCaption(47495, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True, Nothing, Nothing),
                                  False,
                                  Drawing.Color.Blue,
                                  Nothing,
                                  False,
                                  False)

          taxSection.AddParagraph(CStr(cacheItem_TaxReturn.Data.Rows(0).Field(Of Decimal?)(Silos.TaxReturn_NonUSEmployment.Fields.USDTOTALTAXAMT).Value),
                                  True,
                                  Drawing.Color.Blue,
                                  "{0:###,0.00}",
                                  True,
                                  False)
          _report.AddSection(taxSection)
        End If

        ' If all three answer IDs and both amounts are null, hasMatches stays False and this
        ' placeholder appears under the two captions. If only the total tax is set, the flag is
        ' True and the placeholder is skipped.
        If hasMatches = False Then
          _report.AddTextSection("No answers provided",
                                 Nothing,
                                 AlignmentH.Left,
                                 AbstractBorderType.All,
                                 False,
                                 False,
                                 Nothing,
                                 Nothing,
                                 Nothing,
                                 False,
                                 False,
                                 False,
                                 0,
                                 Nothing)
        End If
        ' The spacer is added only inside the non-empty branch, so a skipped screen leaves no
        ' blank gap in the report.
        _report.AddVerticalSpacerSection(1, Nothing, False)
      End If
    End Sub

#End Region


  End Class

End Namespace
