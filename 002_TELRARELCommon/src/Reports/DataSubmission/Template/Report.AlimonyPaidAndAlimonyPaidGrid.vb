' Builds part of a tax return data-submission report: an Adjustments heading, the yes/no answer on
' whether alimony was paid, and a block of detail fields for each alimony record. Each method
' first asks the data layer whether a question set or screen has data for _taxReturnID, and writes
' nothing when it does not. Lookups go through Helpers.RENNONOR.DataLayer. A lookup that fails, or
' one that must return exactly one row but does not, raises CacheItemException and stops
' generation. All output is appended to the shared _report, so sections appear in the order the
' methods are called.
Imports System.Drawing
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Sections

Namespace Reports.DataSubmission.Template
Partial Public Class Report

#Region "Section : Adjustments + PlaceholderSection"

	' ----------------------------------------------------
	' Generates the {Adjustments} placeholder section.
	' ----------------------------------------------------
	Private Sub AdjustmentsSection()

		' Check if there are any questions answered
		Dim result = Helpers.RENNONOR.DataLayer.TaxReturn_QuestionSet.Get(67, _taxReturnID)
		' A failed lookup throws rather than skipping the section, so a data error stops the
		' report instead of silently leaving out the Adjustments heading.
		If Not result.Success Then Throw New Structures.CacheItemException(result)

		' An empty result returns before anything touches _report, so neither the bookmark nor the
		' heading is created.
		If result.IsEmpty Then Exit Sub

		' The bookmark is added before the heading text and under the same name, so it comes
		' directly ahead of the heading in the section order.
		_report.AddBookmarkSection("Adjustments")
		' Only a heading is written here. It passes 13 and Color.DarkGray where the alimony titles
		' below pass 10 and Color.LightGray, which styles it apart from them.
		_report.AddTextSection("Adjustments", Nothing, AlignmentH.Left, AbstractBorderType.Bottom, True, False, 13, Color.Black, Color.DarkGray)

	End Sub

    ' ----------------------------------------------------
    ' Generates the "Alimony paid" section
    ' ----------------------------------------------------
    Private Sub TaxReturn_AlimonyPaid()

        ' Does section have data ?
        Dim result As DAL.Framework.CacheItem = Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(, _taxReturnID, 138)
        ' This check only gates the section. When screen 138 is empty, nothing is written at all:
        ' no title, no placeholder and no spacer.
        If Not result.Success Then Throw New Structures.CacheItemException(result)

        ' Condition : TRUE
        If Not result.IsEmpty Then

            ' Add section title
            _report.AddTextSection("Alimony Paid", Nothing, AlignmentH.Left, AbstractBorderType.Bottom, True, False, 10, Color.Black, Color.LightGray)

            ' Get Alimony paid
            Dim resultAlimonyPaid_yn As Integer? = Nothing
            ' Stays False unless a stored Yes/No answer ID is found, and it alone decides whether
            ' the "No answers provided" placeholder appears.
            Dim answerProvided As Boolean = False
            ' The alimony-paid data for the return is read as a single record.
            Dim innerResult = Helpers.RENNONOR.DataLayer.TaxReturn_AlimonyPaid.Get(_taxReturnID)
            If Not innerResult.Success Then Throw New Structures.CacheItemException(innerResult)
            ' Zero rows and several rows are both errors here; passing True builds the exception
            ' differently from the plain failure above.
            If Not innerResult.IsSingleRow Then Throw New Structures.CacheItemException(innerResult, True)

            ' Reads the answer as a nullable ID. For example, a DBNull column gives Nothing, which
            ' skips the question block, leaves answerProvided False and shows the placeholder.
            resultAlimonyPaid_yn = innerResult.Data.Rows(0).Field(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_AlimonyPaid.Fields.ALIMONYPAIDYNANSWERID)

            If resultAlimonyPaid_yn IsNot Nothing Then

                ' The question caption and its answer are written into one NonBreakingTextSection,
                ' so they are added to the report as a single section.
                Dim textSection1 = New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.Bottom)
                answerProvided = True

                ' [46616] - Q. : Did you pay alimony last year ?
                textSection1.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(46616, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), False)

                ' Alimony paid
                result = Helpers.RENNONOR.DataLayer.YNAnswer.Get(False, innerResult.Data.Rows(0).Field(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_AlimonyPaid.Fields.ALIMONYPAIDYNANSWERID))
                ' result is reused for the answer-name lookup. Its screen check was already
                ' consumed above, so overwriting it loses nothing.
                If Not result.Success Then Throw New Structures.CacheItemException(result)
                If Not result.IsSingleRow Then Throw New Structures.CacheItemException(result, True)
                ' Throughout this file, the second AddParagraph argument is False for captions and
                ' True for answer values, which tells question text from answer text.
                textSection1.AddParagraph(result.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True)

                ' Add to the report
                _report.AddSection(textSection1, SpacerType.Simple)

            End If

            ' If no answers were given...
            If Not answerProvided Then
                ' Written under the title whenever the screen has data but no answer ID is stored,
                ' so the title never stands alone.
                _report.AddTextSection("No answers provided", Nothing, AlignmentH.Left, AbstractBorderType.Bottom)
            End If

            ' The spacer is added on both paths and closes the section after either the answer or
            ' the placeholder.
            _report.AddVerticalSpacerSection(1)

        End If

    End Sub

    ' ----------------------------------------------------
    ' Creates the "Alimony Paid" grid
    ' ----------------------------------------------------
    Private Sub TaxReturn_AlimonyPaidGrid()

        'Does section have data ?
        Dim result = Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(, _taxReturnID, 139)
        ' Uses the same gating as above but on screen 139, so this grid does not depend on whether
        ' the Yes/No answer was written.
        If Not result.Success Then Throw New Structures.CacheItemException(result)

        ' Condition : TRUE
        If Not result.IsEmpty Then

            ' Lists the alimony records for the return. Only each row's record ID is used; every
            ' full record is fetched separately inside the loop.
            Dim result2 = Helpers.RENNONOR.DataLayer.TaxAlimony_PaidSimpleList.Get(_taxReturnID)
            ' Only failure is checked. An empty list is allowed and gives the title with no
            ' records under it.
            If Not result2.Success Then Throw New Structures.CacheItemException(result2)

            ' Add section title
            _report.AddTextSection("Alimony Paid Details", Nothing, AlignmentH.Left, AbstractBorderType.Bottom, True, False, 10, Color.Black, Color.LightGray)

            ' For each row with a non-null record ID, the fields below are written in a fixed
            ' order, each only when its value is not null. A record whose fields are all null
            ' still gets the conversion note, the spacer and possibly a line.
            For Each row As DataRow In result2.Data.Rows

                ' ---------------------------------------------------------
                ' Field : TaxAlimonyID
                ' ---------------------------------------------------------
                If row.Field(Of Integer?)(DAL.Silos.TaxAlimony_PaidSimpleList.Fields.TAXALIMONYID) IsNot Nothing Then
                    ' The record is fetched by its ID and must resolve to exactly one row, or the
                    ' whole report fails.
                    Dim innerResult = Helpers.RENNONOR.DataLayer.TaxAlimony.Get(row.Field(Of Integer?)(DAL.Silos.TaxAlimony_PaidSimpleList.Fields.TAXALIMONYID))
                    If Not innerResult.Success Then Throw New Structures.CacheItemException(innerResult)
                    If Not innerResult.IsSingleRow Then Throw New Structures.CacheItemException(innerResult, True)

                    ' ---------------------------------------------------------
                    ' Field : TSJTypeID
                    ' ---------------------------------------------------------
                    If innerResult.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxAlimony.Fields.TSJTYPEID) IsNot Nothing Then

                        ' Add section
                        Dim ts_TSJTypeID = New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.Bottom)
                        ' [46658] - Q. : Persone (paid to)
                        ts_TSJTypeID.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(46658, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), False)

                        ' The type ID is a key. Its display name is looked up and must match
                        ' exactly one row.
                        Dim innerresult3 = Helpers.RENNONOR.DataLayer.TSJType.Get(innerResult.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxAlimony.Fields.TSJTYPEID))
                        If Not innerresult3.Success Then Throw New Structures.CacheItemException(innerresult3)
                        If Not innerresult3.IsSingleRow Then Throw New Structures.CacheItemException(innerresult3, True)
                        ts_TSJTypeID.AddParagraph(innerresult3.Data.Rows(0).Field(Of String)(DAL.Silos.TSJType.Fields.TSJTYPENAME), True)

                        ' Add to the report
                        _report.AddSection(ts_TSJTypeID, SpacerType.Simple)

                    End If

                    ' ---------------------------------------------------------
                    ' Field : AgreementDate
                    ' ---------------------------------------------------------
                    If innerResult.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxAlimony.Fields.AGREEMENTDATE) IsNot Nothing Then

                        ' Add section
                        Dim ts_AgreementDate = New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.Bottom)
                        ' [46652] - Q. : When did your divorce/seperation agreement take effect ?
                        ts_AgreementDate.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(46652, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), False)

                        ' .Value cannot fail here because the enclosing check rejected Nothing.
                        ' The date is passed as text together with the "dd MMM yyyy" pattern and
                        ' further positional options.
                        ts_AgreementDate.AddParagraph(CStr(innerResult.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxAlimony.Fields.AGREEMENTDATE).Value), True, , "{0:dd MMM yyyy}", , True)

                        ' Add to the report
                        _report.AddSection(ts_AgreementDate, SpacerType.Simple)

                    End If

                    ' ---------------------------------------------------------
                    ' Field : SocialSecurityNo
                    ' ---------------------------------------------------------
                    If innerResult.Data.Rows(0).Field(Of String)(DAL.Silos.TaxAlimony.Fields.SOCIALSECURITYNO) IsNot Nothing Then

                        ' Add section
                        Dim ts_SocialSecurityNo = New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.Bottom)
                        ' [46661] - Q. : Social Security/Tax ID number
                        ts_SocialSecurityNo.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(46661, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), False)

                        ' The stored number is passed as it is, along with a format pattern; any
                        ' formatting is left to AddParagraph.
                        ts_SocialSecurityNo.AddParagraph(innerResult.Data.Rows(0).Field(Of String)(DAL.Silos.TaxAlimony.Fields.SOCIALSECURITYNO), True, , "{0:aaa-aa-aaaa}")

                        ' Add to the report
                        _report.AddSection(ts_SocialSecurityNo, SpacerType.Simple)

                    End If

                    ' ---------------------------------------------------------
                    ' Field : CurrencyID
                    ' ---------------------------------------------------------
                    If innerResult.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxAlimony.Fields.CURRENCYID) IsNot Nothing Then

                        ' Add section
                        Dim ts_CurrencyID = New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.Bottom)
                        ' [46655] - Q. : Currency
                        ts_CurrencyID.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(46655, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), False)

                        ' The name innerresult3 is declared again in a separate block scope. The
                        ' currency ID is resolved to its code, again requiring exactly one row.
                        Dim innerresult3 = Helpers.RENNONOR.DataLayer.Currency.Get(innerResult.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxAlimony.Fields.CURRENCYID))
                        If Not innerresult3.Success Then Throw New Structures.CacheItemException(innerresult3)
                        If Not innerresult3.IsSingleRow Then Throw New Structures.CacheItemException(innerresult3, True)
                        ' The report shows the currency code, not the numeric ID.
                        ts_CurrencyID.AddParagraph(innerresult3.Data.Rows(0).Field(Of String)(DAL.Silos.Currency.Fields.CURRENCYCODE), True)

                        ' Add to the report
                        _report.AddSection(ts_CurrencyID, SpacerType.Simple)

                    End If

                    ' ---------------------------------------------------------
                    ' Field : AlimonyAmt
                    ' ---------------------------------------------------------
                    If innerResult.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxAlimony.Fields.ALIMONYAMT) IsNot Nothing Then

                        ' Add section
                        Dim ts_AlimonyAmt = New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.Bottom)
                        ' [46653] - Q. : Amount
                        ts_AlimonyAmt.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(46653, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), False)

                        ' After the non-null check, the amount is turned into text with CStr and
                        ' passed with the "###,0.00" pattern. The trailing True is passed for
                        ' every money field in this loop.
                        ts_AlimonyAmt.AddParagraph(CStr(innerResult.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxAlimony.Fields.ALIMONYAMT).Value), True, , "{0:###,0.00}", True)

                        ' Add to the report
                        _report.AddSection(ts_AlimonyAmt, SpacerType.Simple)

                    End If

                    ' ---------------------------------------------------------
                    ' Field : PriorYearAlimonyAmtUSD
                    ' ---------------------------------------------------------
                    If innerResult.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxAlimony.Fields.PRIORYEARALIMONYAMTUSD) IsNot Nothing Then

                        ' Add section
                        Dim ts_PriorYearAlimonyAmtUSD = New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.Bottom)
                        ' [49846] - Q. : Amount Paid (IRS)
                        ts_PriorYearAlimonyAmtUSD.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(49846, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), False)

                        ' Rendered the same way as the amount above, for the prior-year figure.
                        ts_PriorYearAlimonyAmtUSD.AddParagraph(CStr(innerResult.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxAlimony.Fields.PRIORYEARALIMONYAMTUSD).Value), True, , "{0:###,0.00}", True)

                        ' Add to the report
                        _report.AddSection(ts_PriorYearAlimonyAmtUSD, SpacerType.Simple)

                    End If

                    ' ---------------------------------------------------------
                    ' Field : ExchangeRateText
                    ' ---------------------------------------------------------
                    If innerResult.Data.Rows(0).Field(Of String)(DAL.Silos.TaxAlimony.Fields.EXCHANGERATETEXT) IsNot Nothing Then

                        ' Add section
                        Dim ts_ExchangeRateText = New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.Bottom)
                        ' [47448] - Q. : Exchange rate
                        ts_ExchangeRateText.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(47448, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), False, Color.Blue)

                        ' Both the caption and the value are blue, like the converted amount
                        ' below. This sets the conversion lines apart from the fields drawn in the
                        ' default colour.
                        ts_ExchangeRateText.AddParagraph(innerResult.Data.Rows(0).Field(Of String)(DAL.Silos.TaxAlimony.Fields.EXCHANGERATETEXT), True, Color.Blue)

                        ' Add to the report
                        _report.AddSection(ts_ExchangeRateText, SpacerType.Simple)

                    End If

                    ' ---------------------------------------------------------
                    ' Field : USDAlimonyAmt
                    ' ---------------------------------------------------------
                    If innerResult.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxAlimony.Fields.USDALIMONYAMT) IsNot Nothing Then

                        ' Add section
                        Dim ts_USDAlimonyAmt = New NonBreakingTextSection(_report.PageType, AlignmentH.Left, AbstractBorderType.Bottom)
                        ' [47449] - Q. : Converted amount
                        ts_USDAlimonyAmt.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(47449, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), False, Color.Blue)

                        ' Color.Blue goes in the third slot, which the other money fields leave
                        ' empty, so the converted amount alone among the money fields is coloured.
                        ts_USDAlimonyAmt.AddParagraph(CStr(innerResult.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxAlimony.Fields.USDALIMONYAMT).Value), True, Color.Blue, "{0:###,0.00}", True)

                        ' Add to the report
                        _report.AddSection(ts_USDAlimonyAmt, SpacerType.Simple)

                    End If

                    'Conversion Box
                    _report.AddTextSection("US$ conversions are made at the IRS standard exchange rate. Spot rates (e.g. for capital gains) will be reviewed as we process your tax return.", Nothing, AlignmentH.Left, AbstractBorderType.Bottom, , , , Color.Blue)

                    ' Add spacer section
                    _report.AddVerticalSpacerSection(1)

                    ' Add line section
                    If Helpers.GeneralHelpers.IsNotLast(row) Then _report.AddVerticalLineSection()

                End If
            Next

        End If

    End Sub

#End Region

End Class
End Namespace
