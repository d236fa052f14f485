' Adds the details of gifts or inheritance from a person to the data submission report for one tax
' return, as one method of the partial Report class. It first checks whether the question screen
' fetched with ID 27 holds an answer. It then loads the list of gifts for the return, loads each
' listed gift's full row, and appends one text section per filled field in a fixed order. Captions
' come from CaptionHelper, keyed by map IDs plus the client, return type, tax year, spouse flag
' and workflow type held in the class's fields, and coded fields are looked up to their display
' names. Any failed or non-single-row fetch throws CacheItemException and stops the method,
' leaving the sections already added in _report.
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace Reports.DataSubmission.Template
Partial Public Class Report
    Implements RalnoRo.Reporting.Interfaces.IReport

#Region "Constructor(s)"


#End Region

#Region "Report Rows"


    ''' <summary>
    ''' Reads _taxReturnID and the caption context fields and writes only to _report; nothing is
    ''' returned, so its whole effect is the sections appended to the report, in the order this code
    ''' adds them.
    ''' </summary>
    Private Sub TaxReturn_GiftFromPersonGrid()

        ' The answer to this question screen gates the whole block: when it is empty, neither the
        ' heading nor any gift details are written. A failed fetch throws rather than being
        ' treated as no answer.
        Dim cTaxReturn_QuestionScreen = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(taxReturnID:=_taxReturnID, aFDOSID:=27)
        If Not cTaxReturn_QuestionScreen.Success Then Throw New CacheItemException(cTaxReturn_QuestionScreen)

        ' has an answer
        If Not cTaxReturn_QuestionScreen.IsEmpty Then

            ' The simple list supplies the gift IDs; each gift's fields are fetched one at a time
            ' below, so a return with three gifts makes three TaxGift calls plus one lookup per
            ' coded field that is filled.
            Dim cTaxGift_FromPersonSimpleList = RENNONOR.DataLayer.TaxGift_FromPersonSimpleList.Get(taxReturnID:=_taxReturnID)
            If Not cTaxGift_FromPersonSimpleList.Success Then Throw New CacheItemException(cTaxGift_FromPersonSimpleList)

            ' Written once before the loop, so it appears even when the list has no rows or every
            ' row lacks a gift ID.
            _report.AddTextSection("Gifts or Inheritance from a Person - Details", , , , True, , 10, Drawing.Color.Black, Drawing.Color.LightGray)

            For Each rTaxGift_FromPersonSimpleList As DataRow In cTaxGift_FromPersonSimpleList.Data.Rows

                ' Rows without a gift ID are skipped entirely, with no note, spacer or divider.
                If rTaxGift_FromPersonSimpleList.Field(Of Integer?)(DAL.Silos.TaxGift_FromPersonSimpleList.Fields.TAXGIFTID) IsNot Nothing Then

                    Dim cTaxGift = RENNONOR.DataLayer.TaxGift.Get(taxGiftID:=rTaxGift_FromPersonSimpleList.Field(Of Integer?)(DAL.Silos.TaxGift_FromPersonSimpleList.Fields.TAXGIFTID))
                    If Not cTaxGift.Success Then Throw New CacheItemException(cTaxGift)
                    ' Rows(0) is read next, so the result must hold exactly one row; zero or
                    ' several rows throw instead of picking one.
                    If Not cTaxGift.IsSingleRow Then Throw New CacheItemException(cTaxGift, True)

                    Dim rTaxGift = cTaxGift.Data.Rows(0)

                    ' TSJTYPEID
                    If rTaxGift.Field(Of Integer?)(DAL.Silos.TaxGift.Fields.TSJTYPEID) IsNot Nothing Then

                        ' Each field uses the same pattern: a caption paragraph, then a value
                        ' paragraph, then AddSection. A null field adds nothing, so a caption
                        ' never appears without its value.
                        Dim nbtsTSJType As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)

                        nbtsTSJType.AddParagraph(text:=CaptionHelper.GetScreenControlCaption(dAFDOSMAPID:=44623, clientID:=_clientID, taxReturnTypeID:=_taxReturnTypeID, taxYear:=_taxYear, inclSpouse_IsYes:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID))
                        ' The caption is already in the section, but a failed or ambiguous lookup
                        ' throws before AddSection, so the section never reaches the report.
                        Dim cTSJType = RENNONOR.DataLayer.TSJType.Get(tsjTypeID:=rTaxGift.Field(Of Integer?)(DAL.Silos.TaxGift.Fields.TSJTYPEID))
                        If Not cTSJType.Success Then Throw New CacheItemException(cTSJType)
                        If Not cTSJType.IsSingleRow Then Throw New CacheItemException(cTSJType, True)
                        nbtsTSJType.AddParagraph(text:=cTSJType.Data.Rows(0).Field(Of String)(DAL.Silos.TSJType.Fields.TSJTYPENAME), replaceCrLfWithLineBreak:=True)

                        _report.AddSection(section:=nbtsTSJType)

                    End If

                    ' CURRENCY
                    If rTaxGift.Field(Of Integer?)(DAL.Silos.TaxGift.Fields.CURRENCYID) IsNot Nothing Then

                        Dim nbtsCurrency As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)

                        nbtsCurrency.AddParagraph(text:=CaptionHelper.GetScreenControlCaption(dAFDOSMAPID:=37176, clientID:=_clientID, taxReturnTypeID:=_taxReturnTypeID, taxYear:=_taxYear, inclSpouse_IsYes:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID))
                        ' Shows the currency code only; the amount below is printed without a
                        ' symbol, so this section is what labels it.
                        Dim cCurrency = RENNONOR.DataLayer.Currency.Get(currencyID:=rTaxGift.Field(Of Integer?)(DAL.Silos.TaxGift.Fields.CURRENCYID))
                        If Not cCurrency.Success Then Throw New CacheItemException(cCurrency)
                        If Not cCurrency.IsSingleRow Then Throw New CacheItemException(cCurrency, True)
                        nbtsCurrency.AddParagraph(text:=cCurrency.Data.Rows(0).Field(Of String)(DAL.Silos.Currency.Fields.CURRENCYCODE), replaceCrLfWithLineBreak:=True)

                        _report.AddSection(section:=nbtsCurrency)

                    End If

                    ' GIFTAMT
                    If rTaxGift.Field(Of Decimal?)(DAL.Silos.TaxGift.Fields.GIFTAMT) IsNot Nothing Then

                        Dim nbtsGiftAmt As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)

                        nbtsGiftAmt.AddParagraph(text:=CaptionHelper.GetScreenControlCaption(dAFDOSMAPID:=37178, clientID:=_clientID, taxReturnTypeID:=_taxReturnTypeID, taxYear:=_taxYear, inclSpouse_IsYes:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID))
                        ' The amount is reached with .Value only after the null check above, and
                        ' CStr turns it into text before the format string is handed over, e.g.
                        ' 1234.5 becomes "1234.5"; the value is right-aligned.
                        nbtsGiftAmt.AddParagraph(text:=CStr(rTaxGift.Field(Of Decimal?)(DAL.Silos.TaxGift.Fields.GIFTAMT).Value), replaceCrLfWithLineBreak:=True, dataFormat:="{0:###,0.00}", isRightAligned:=True)

                        _report.AddSection(section:=nbtsGiftAmt)

                    End If

                    ' GIFTDATE
                    If rTaxGift.Field(Of Date?)(DAL.Silos.TaxGift.Fields.GIFTDATE) IsNot Nothing Then

                        Dim nbtsGiftDate As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)

                        nbtsGiftDate.AddParagraph(text:=CaptionHelper.GetScreenControlCaption(dAFDOSMAPID:=37179, clientID:=_clientID, taxReturnTypeID:=_taxReturnTypeID, taxYear:=_taxYear, inclSpouse_IsYes:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID))
                        ' Arguments here are positional; the one whose meaning shows is the
                        ' format, giving day, abbreviated month name and four-digit year.
                        nbtsGiftDate.AddParagraph(CStr(rTaxGift.Field(Of Date?)(DAL.Silos.TaxGift.Fields.GIFTDATE).Value), True, Nothing, "{0:dd MMM yyyy}", False, True)

                        _report.AddSection(section:=nbtsGiftDate)

                    End If

                    ' GIFTDESC
                    If rTaxGift.Field(Of String)(DAL.Silos.TaxGift.Fields.GIFTDESC) IsNot Nothing Then

                        Dim nbtsGiftDesc As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)

                        nbtsGiftDesc.AddParagraph(text:=CaptionHelper.GetScreenControlCaption(dAFDOSMAPID:=37180, clientID:=_clientID, taxReturnTypeID:=_taxReturnTypeID, taxYear:=_taxYear, inclSpouse_IsYes:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID))
                        nbtsGiftDesc.AddParagraph(text:=rTaxGift.Field(Of String)(DAL.Silos.TaxGift.Fields.GIFTDESC), replaceCrLfWithLineBreak:=True)

                        _report.AddSection(section:=nbtsGiftDesc)

                    End If

                    ' GIFTTOFROMTEXT
                    If rTaxGift.Field(Of String)(DAL.Silos.TaxGift.Fields.GIFTTOFROMTEXT) IsNot Nothing Then

                        Dim nbtsGiftToFrom As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)

                        nbtsGiftToFrom.AddParagraph(text:=CaptionHelper.GetScreenControlCaption(37182, clientID:=_clientID, taxReturnTypeID:=_taxReturnTypeID, taxYear:=_taxYear, inclSpouse_IsYes:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID))
                        nbtsGiftToFrom.AddParagraph(text:=rTaxGift.Field(Of String)(DAL.Silos.TaxGift.Fields.GIFTTOFROMTEXT), replaceCrLfWithLineBreak:=True)

                        _report.AddSection(section:=nbtsGiftToFrom)

                    End If

                    ' TAXRELATIONSHIPID
                    If rTaxGift.Field(Of Integer?)(DAL.Silos.TaxGift.Fields.TAXRELATIONSHIPID) IsNot Nothing Then

                        Dim nbtsTaxRelationship As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)
                        nbtsTaxRelationship.AddParagraph(text:=CaptionHelper.GetScreenControlCaption(dAFDOSMAPID:=37186, clientID:=_clientID, taxReturnTypeID:=_taxReturnTypeID, taxYear:=_taxYear, inclSpouse_IsYes:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID))
                        ' Same single-row rule as the other lookups; the display name, not the ID,
                        ' is printed.
                        Dim cTaxRelationship = RENNONOR.DataLayer.TaxRelationship.Get(taxRelationshipID:=rTaxGift.Field(Of Integer?)(DAL.Silos.TaxGift.Fields.TAXRELATIONSHIPID))
                        If Not cTaxRelationship.Success Then Throw New CacheItemException(cTaxRelationship)
                        If Not cTaxRelationship.IsSingleRow Then Throw New CacheItemException(cTaxRelationship, True)
                        nbtsTaxRelationship.AddParagraph(text:=cTaxRelationship.Data.Rows(0).Field(Of String)(DAL.Silos.TaxRelationship.Fields.TAXRELATIONSHIPNAME), replaceCrLfWithLineBreak:=True)

                        _report.AddSection(section:=nbtsTaxRelationship)

                    End If

                    ' OTHERRELATIONSHIPTEXT
                    If rTaxGift.Field(Of String)(DAL.Silos.TaxGift.Fields.OTHERRELATIONSHIPTEXT) IsNot Nothing Then

                        Dim nbtsOtherRelationship As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)
                        ' Checked separately from the relationship ID, so both the looked-up
                        ' relationship and this free text can appear for the same gift.
                        nbtsOtherRelationship.AddParagraph(text:=CaptionHelper.GetScreenControlCaption(dAFDOSMAPID:=37184, clientID:=_clientID, taxReturnTypeID:=_taxReturnTypeID, taxYear:=_taxYear, inclSpouse_IsYes:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID))
                        nbtsOtherRelationship.AddParagraph(text:=rTaxGift.Field(Of String)(DAL.Silos.TaxGift.Fields.OTHERRELATIONSHIPTEXT), replaceCrLfWithLineBreak:=True)

                        _report.AddSection(section:=nbtsOtherRelationship)

                    End If

                    ' GIFTREASONTEXT
                    If rTaxGift.Field(Of String)(DAL.Silos.TaxGift.Fields.GIFTREASONTEXT) IsNot Nothing Then

                        Dim nbtsGiftReasonText As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)

                        nbtsGiftReasonText.AddParagraph(text:=CaptionHelper.GetScreenControlCaption(dAFDOSMAPID:=37181, clientID:=_clientID, taxReturnTypeID:=_taxReturnTypeID, taxYear:=_taxYear, inclSpouse_IsYes:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID))
                        nbtsGiftReasonText.AddParagraph(text:=rTaxGift.Field(Of String)(DAL.Silos.TaxGift.Fields.GIFTREASONTEXT), replaceCrLfWithLineBreak:=True)

                        _report.AddSection(section:=nbtsGiftReasonText)

                    End If

                    ' ExchangeRate
                    If rTaxGift.Field(Of String)(DAL.Silos.TaxGift.Fields.COMPOSITEEXCHANGERATEDATETEXT) IsNot Nothing Then

                        ' The exchange-rate text is printed as one stored string, in blue, as are
                        ' the US$ amount and the note that follow.
                        Dim nbtsExchangeRate As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)

                        nbtsExchangeRate.AddParagraph(text:=CaptionHelper.GetScreenControlCaption(dAFDOSMAPID:=47433, clientID:=_clientID, taxReturnTypeID:=_taxReturnTypeID, taxYear:=_taxYear, inclSpouse_IsYes:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID), textColor:=Drawing.Color.Blue)
                        nbtsExchangeRate.AddParagraph(text:=rTaxGift.Field(Of String)(DAL.Silos.TaxGift.Fields.COMPOSITEEXCHANGERATEDATETEXT), replaceCrLfWithLineBreak:=True, textColor:=Drawing.Color.Blue)

                        _report.AddSection(section:=nbtsExchangeRate)

                    End If

                    ' USDGIFTAMT
                    If rTaxGift.Field(Of Decimal?)(DAL.Silos.TaxGift.Fields.USDGIFTAMT) IsNot Nothing Then

                        Dim nbtsUSDCarClassPrice As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)

                        nbtsUSDCarClassPrice.AddParagraph(text:=CaptionHelper.GetScreenControlCaption(dAFDOSMAPID:=47434, clientID:=_clientID, taxReturnTypeID:=_taxReturnTypeID, taxYear:=_taxYear, inclSpouse_IsYes:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID), textColor:=Drawing.Color.Blue)
                        ' Same number format and right alignment as the original amount, so the
                        ' two figures line up on the page.
                        nbtsUSDCarClassPrice.AddParagraph(text:=CStr(rTaxGift.Field(Of Decimal?)(DAL.Silos.TaxGift.Fields.USDGIFTAMT).Value), replaceCrLfWithLineBreak:=True, dataFormat:="{0:###,0.00}", isRightAligned:=True, textColor:=Drawing.Color.Blue)

                        _report.AddSection(section:=nbtsUSDCarClassPrice)

                    End If

                    ' Added after every gift that has an ID, whether or not that gift has any US$
                    ' fields.
                    _report.AddTextSection("US$ conversions are made at the IRS standard exchange rate. Spot rates (e.g. for capital gains) will be reviewed as we process your tax return.", , , , , , , Drawing.Color.Blue)
                    ' The spacer and the optional divider follow the note, so each gift's block
                    ' ends the same way.
                    _report.AddVerticalSpacerSection()

                    ' IsNotLast is given the list row, so a divider separates consecutive gifts
                    ' but none follows the final row of the list.
                    If GeneralHelpers.IsNotLast(rTaxGift_FromPersonSimpleList) Then _report.AddVerticalLineSection()

                End If

            Next

        End If

    End Sub


#End Region

End Class
End Namespace
