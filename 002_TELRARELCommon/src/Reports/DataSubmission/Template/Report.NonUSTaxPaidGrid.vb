' Adds the parts of a tax return's data submission report that list non-US tax payments and that
' head the other tax credits groups. Each routine first queries the data layer for the return in
' _taxReturnID, and throws CacheItemException when a query fails. It writes nothing when the
' queried set is empty. The payment routine walks the return's list of non-US tax payments and
' loads each payment record. For each populated field it appends a non-breaking caption and value
' pair, resolving ID fields to names through further lookups. All output is appended to the shared
' _report in call order, so the order in which these routines are called sets their order in the
' finished report.
Imports System.Drawing
Imports RalnoRo.Reporting.Interfaces
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.DAL.ViewSilos
Imports RalnoRo.Reporting.Constants
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.CaptionHelper
Imports TELRAREL.Common.DAL.Silos

Namespace Reports.DataSubmission.Template
Partial Public Class Report : Implements IReport

#Region "Declarations"

#End Region

#Region "Sections"

    ''' <summary>
    ''' Appends the details block for non-US tax payments. It writes a grey heading, then one group
    ''' of field sections for each payment that has an ID. Each group is closed by the conversion
    ''' note, a spacer and, depending on the row, a separator line.
    ''' </summary>
    Private Sub TaxReturn_NonUSTaxPaidGrid()

        ' The question screen result serves only as a gate: its rows are never read, but an empty
        ' result skips the whole block, including the heading.
        Dim taxRtnNonTaxPayDetails_List As CacheItem =
            RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(taxReturnID:=_taxReturnID, questionScreenTypeID:=41)
        ' A failed query aborts building the report rather than silently leaving this section out.
        If Not taxRtnNonTaxPayDetails_List.Success Then Throw New CacheItemException(taxRtnNonTaxPayDetails_List)

        If taxRtnNonTaxPayDetails_List.IsEmpty = False Then

            ' The simple list supplies only the payment IDs; the values shown below come from a
            ' separate lookup for each payment.
            Dim TaxPayment_NonUSSimpleList As CacheItem =
                RENNONOR.DataLayer.TaxPayment_NonUSSimpleList.Get(taxReturnID:=_taxReturnID)
            If TaxPayment_NonUSSimpleList.Success = False Then Throw New CacheItemException(TaxPayment_NonUSSimpleList)

            ' Written once, before the loop, so the heading appears whenever the question screen
            ' has data, even if the payment list holds no rows.
            _report.AddTextSection(text:="Non-US Tax Payment or Refund - Details",
                                   fontSize:=10,
                                   fontColor:=Color.Black,
                                   textAlign:=RalnoRo.Reporting.Constants.AlignmentH.Left,
                                   borderType:=RalnoRo.Reporting.Constants.AbstractBorderType.NoBorder,
                                   useBackgroundColour:=True,
                                   backgroundColor:=Color.LightGray)

            ' Payments are printed in the order the data layer returned the rows.
            For Each tpRow As DataRow In TaxPayment_NonUSSimpleList.Data.Rows

                ' Rows whose payment ID is null produce no output at all, not even the note,
                ' spacer or separator line.
                If tpRow.Field(Of Integer?)(DAL.Silos.TaxPayment_NonUSSimpleList.Fields.TAXPAYMENTID).HasValue Then

                    Dim record As CacheItem =
                        RENNONOR.DataLayer.TaxPayment.Get(taxPaymentID:=tpRow.Field(Of Integer?)(DAL.Silos.TaxPayment_NonUSSimpleList.Fields.TAXPAYMENTID))
                    If record.Success = False Then Throw New CacheItemException(record)
                    ' Each lookup here must return exactly one row. Zero or several rows raise
                    ' CacheItemException with the extra True flag, separately from the failure
                    ' case above, so the later reads of Rows(0) always have a row to read.
                    If record.IsSingleRow = False Then Throw New CacheItemException(record, True)

                    ' Each field below follows the same pattern. The nullable column is tested,
                    ' and only when it has a value is a NonBreakingTextSection emitted, holding
                    ' the caption from GetScreenControlCaption and then the value on a new line. A
                    ' missing value leaves out both caption and value.
                    If record.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxPayment.Fields.TSJTYPEID).HasValue Then
                        Dim NonBreakingTextSection0 As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)
                        NonBreakingTextSection0.AddParagraph(caption:=GetScreenControlCaption(screenFieldID:=47151, clientID:=_clientID, taxReturnTypeID:=_taxReturnTypeID, taxYear:=_taxYear, inclSpouse_IsYes:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID, isRequired:=True))

                        ' The stored value is an ID, so it is resolved to its display name through
                        ' the matching lookup; country, tax type and payment type are translated
                        ' the same way below.
                        Dim TSJType As CacheItem =
                            RENNONOR.DataLayer.TSJType.Get(tsjTypeID:=record.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxPayment.Fields.TSJTYPEID), isOverseas:=False)
                        If TSJType.Success = False Then Throw New CacheItemException(TSJType)
                        If TSJType.IsSingleRow = False Then Throw New CacheItemException(TSJType, True)

                        NonBreakingTextSection0.AddParagraph(caption:=TSJType.Data.Rows(0).Field(Of String)(DAL.Silos.TSJType.Fields.TSJTYPENAME), newLine:=True)
                        ' Each field gets its own section, added to the report only after both
                        ' paragraphs are in it.
                        _report.AddSection(reportSection:=NonBreakingTextSection0)
                    End If

                    If record.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxPayment.Fields.COUNTRYID).HasValue Then
                        Dim NonBreakingTextSection1 As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)
                        NonBreakingTextSection1.AddParagraph(caption:=GetScreenControlCaption(screenFieldID:=47137, clientID:=_clientID, taxReturnTypeID:=_taxReturnTypeID, taxYear:=_taxYear, inclSpouse_IsYes:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID, isRequired:=True))

                        Dim country As CacheItem =
                            RENNONOR.DataLayer.Country.Get(countryID:=record.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxPayment.Fields.COUNTRYID), isOverseas:=False, isMostRecentPayroll:=False, isADPIsPayrollCountry:=False)
                        If country.Success = False Then Throw New CacheItemException(country)
                        If country.IsSingleRow = False Then Throw New CacheItemException(country, True)

                        NonBreakingTextSection1.AddParagraph(caption:=country.Data.Rows(0).Field(Of String)(DAL.Silos.Country.Fields.COUNTRYNAME), newLine:=True)
                        _report.AddSection(reportSection:=NonBreakingTextSection1)
                    End If

                    If record.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxPayment.Fields.TAXTYPEID).HasValue Then
                        Dim NonBreakingTextSection2 As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)
                        NonBreakingTextSection2.AddParagraph(caption:=GetScreenControlCaption(screenFieldID:=47145, clientID:=_clientID, taxReturnTypeID:=_taxReturnTypeID, taxYear:=_taxYear, inclSpouse_IsYes:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID, isRequired:=True))

                        Dim TaxType As CacheItem =
                            RENNONOR.DataLayer.TaxType.Get(taxTypeID:=record.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxPayment.Fields.TAXTYPEID))
                        If TaxType.Success = False Then Throw New CacheItemException(TaxType)
                        If TaxType.IsSingleRow = False Then Throw New CacheItemException(TaxType, True)

                        NonBreakingTextSection2.AddParagraph(caption:=TaxType.Data.Rows(0).Field(Of String)(DAL.Silos.TaxType.Fields.TAXTYPENAME), newLine:=True)
                        _report.AddSection(reportSection:=NonBreakingTextSection2)
                    End If

                    ' The column is read as DateTime? for the test and as Date? below; in Visual
                    ' Basic both name the same type.
                    If record.Data.Rows(0).Field(Of DateTime?)(DAL.Silos.TaxPayment.Fields.TAXDATE).HasValue Then
                        Dim NonBreakingTextSection3 As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)
                        NonBreakingTextSection3.AddParagraph(caption:=GetScreenControlCaption(screenFieldID:=47141, clientID:=_clientID, taxReturnTypeID:=_taxReturnTypeID, taxYear:=_taxYear, inclSpouse_IsYes:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID, isRequired:=True))

                        ' Unlike the other fields, this call passes its arguments by position: the
                        ' date converted with CStr, then a day, month and year pattern.
                        NonBreakingTextSection3.AddParagraph(CStr(record.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxPayment.Fields.TAXDATE).Value),
                                                    True, Nothing, "{0:dd MMM yyyy}", False, True)
                        _report.AddSection(reportSection:=NonBreakingTextSection3)
                    End If

                    If record.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxPayment.Fields.TAXPAYMENTTYPEID).HasValue Then
                        Dim NonBreakingTextSection4 As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)
                        NonBreakingTextSection4.AddParagraph(caption:=GetScreenControlCaption(screenFieldID:=47177, clientID:=_clientID, taxReturnTypeID:=_taxReturnTypeID, taxYear:=_taxYear, inclSpouse_IsYes:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID, isRequired:=True))

                        Dim TaxPaymentType As CacheItem =
                            RENNONOR.DataLayer.TaxPaymentType.Get(taxPaymentTypeID:=record.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxPayment.Fields.TAXPAYMENTTYPEID))
                        If TaxPaymentType.Success = False Then Throw New CacheItemException(TaxPaymentType)
                        If TaxPaymentType.IsSingleRow = False Then Throw New CacheItemException(TaxPaymentType, True)

                        NonBreakingTextSection4.AddParagraph(caption:=TaxPaymentType.Data.Rows(0).Field(Of String)(DAL.Silos.TaxPaymentType.Fields.TAXPAYMENTTYPENAME), newLine:=True)
                        _report.AddSection(reportSection:=NonBreakingTextSection4)
                    End If

                    If record.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxPayment.Fields.CURRENCYID).HasValue Then
                        Dim NonBreakingTextSection5 As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)
                        NonBreakingTextSection5.AddParagraph(caption:=GetScreenControlCaption(screenFieldID:=47138, clientID:=_clientID, taxReturnTypeID:=_taxReturnTypeID, taxYear:=_taxYear, inclSpouse_IsYes:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID, isRequired:=True))

                        Dim Currency As CacheItem =
                            RENNONOR.DataLayer.Currency.Get(currencyID:=record.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxPayment.Fields.CURRENCYID), isOverseas:=False, isUSD:=False)
                        If Currency.Success = False Then Throw New CacheItemException(Currency)
                        If Currency.IsSingleRow = False Then Throw New CacheItemException(Currency, True)

                        ' Currency is shown by the code column from the currency lookup, not by a
                        ' name.
                        NonBreakingTextSection5.AddParagraph(caption:=Currency.Data.Rows(0).Field(Of String)(DAL.Silos.Currency.Fields.CURRENCYCODE), newLine:=True)
                        _report.AddSection(reportSection:=NonBreakingTextSection5)
                    End If

                    If record.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxPayment.Fields.TAXAMT).HasValue Then
                        Dim NonBreakingTextSection6 As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)
                        NonBreakingTextSection6.AddParagraph(caption:=GetScreenControlCaption(screenFieldID:=47139, clientID:=_clientID, taxReturnTypeID:=_taxReturnTypeID, taxYear:=_taxYear, inclSpouse_IsYes:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID, isRequired:=True))

                        ' The amount is converted to text with CStr and handed over with a grouped
                        ' two-decimal pattern and right alignment.
                        NonBreakingTextSection6.AddParagraph(caption:=CStr(record.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxPayment.Fields.TAXAMT).Value),
                                                    newLine:=True, stringFormat:="{0:###,0.00}", rightAlign:=True)
                        _report.AddSection(reportSection:=NonBreakingTextSection6)
                    End If

                    ' The exchange rate is a stored text column, so it is shown as it is, with no
                    ' lookup. The check is against Nothing, so only a null value leaves it out.
                    If record.Data.Rows(0).Field(Of String)(DAL.Silos.TaxPayment.Fields.EXCHANGERATETEXT) IsNot Nothing Then
                        Dim NonBreakingTextSection7 As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)
                        ' This block, the US dollar amount block and the note after them are all
                        ' written in blue text.
                        NonBreakingTextSection7.AddParagraph(caption:=GetScreenControlCaption(screenFieldID:=47459, clientID:=_clientID, taxReturnTypeID:=_taxReturnTypeID, taxYear:=_taxYear, inclSpouse_IsYes:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID, isRequired:=True), fontColor:=Color.Blue)
                        NonBreakingTextSection7.AddParagraph(caption:=record.Data.Rows(0).Field(Of String)(DAL.Silos.TaxPayment.Fields.EXCHANGERATETEXT),
                                                    newLine:=True, fontColor:=Color.Blue)
                        _report.AddSection(reportSection:=NonBreakingTextSection7)
                    End If

                    ' The US dollar amount is read directly from the payment record; no conversion
                    ' is calculated here.
                    If record.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxPayment.Fields.USDTAXAMT).HasValue Then
                        Dim NonBreakingTextSection8 As New RalnoRo.Reporting.Sections.NonBreakingTextSection(_report.PageType)
                        NonBreakingTextSection8.AddParagraph(caption:=GetScreenControlCaption(screenFieldID:=47462, clientID:=_clientID, taxReturnTypeID:=_taxReturnTypeID, taxYear:=_taxYear, inclSpouse_IsYes:=_inclSpouse_IsYes, workflowTypeID:=_workflowTypeID, isRequired:=True), fontColor:=Color.Blue)
                        NonBreakingTextSection8.AddParagraph(caption:=CStr(record.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxPayment.Fields.USDTAXAMT).Value),
                                                    newLine:=True, fontColor:=Color.Blue, stringFormat:="{0:###,0.00}", rightAlign:=True)
                        _report.AddSection(reportSection:=NonBreakingTextSection8)
                    End If

                    ' The conversion note is added for every payment with an ID, whether or not an
                    ' exchange rate or US dollar amount was printed for it.
                    _report.AddTextSection(text:="US$ conversions are made at the IRS standard exchange rate. Spot rates (e.g. for capital gains) will be reviewed as we process your tax return.",
                                           fontColor:=Color.Blue,
                                           textAlign:=RalnoRo.Reporting.Constants.AlignmentH.Left, borderType:=RalnoRo.Reporting.Constants.AbstractBorderType.NoBorder)

                    ' The spacer follows every printed payment, including the last one.
                    _report.AddVerticalSpacerSection(1)
                    ' IsNotLast is given the row itself, so whether the horizontal line follows
                    ' depends on that row's position in the payment list.
                    If GeneralHelpers.IsNotLast(tpRow) Then _report.AddVerticalLineSection()
                End If

            Next

        End If

    End Sub

    ''' <summary>
    ''' Adds the centred group heading only when the question set query returns rows. The query's
    ''' arguments and the heading's settings are both passed by position, and the title is the only
    ''' content added.
    ''' </summary>
    Private Sub OtherTaxCreditsAndPaymentsGroupSection()

        Dim OtherTaxCreditsAndPaymentsGroupSection As CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionSet.Get(Nothing, _taxReturnID, False, True, 6, Nothing)
        If OtherTaxCreditsAndPaymentsGroupSection.Success = False Then Throw New CacheItemException(OtherTaxCreditsAndPaymentsGroupSection)

        If OtherTaxCreditsAndPaymentsGroupSection.IsEmpty = False Then
            _report.AddTextSection("Other Tax Credits And Payments", 1000, RalnoRo.Reporting.Constants.AlignmentH.Center, RalnoRo.Reporting.Constants.AbstractBorderType.NoBorder, True, False, 30, Nothing, Nothing, False, True, True)
        End If

    End Sub

    ''' <summary>
    ''' Adds a bookmark and then a dark grey 13-point heading for the other tax credits group, but
    ''' only when the question set query returns rows for this return.
    ''' </summary>
    Private Sub OtherTaxCreditsSection()

        Dim OtherTaxCreditsGroupSection As CacheItem = RENNONOR.DataLayer.TaxReturn_QuestionSet.Get(questionSetID:=62, taxReturnID:=_taxReturnID)
        If OtherTaxCreditsGroupSection.Success = False Then Throw New CacheItemException(OtherTaxCreditsGroupSection)

        If OtherTaxCreditsGroupSection.IsEmpty = False Then

            ' The bookmark is added immediately before the heading, so an empty set skips both of
            ' them together.
            _report.AddBookmarkSection("Other Tax Credits")
            _report.AddTextSection(text:="Other Tax Credits", fontSize:=13, fontColor:=Color.Black, backgroundColor:=Color.DarkGray, textAlign:=RalnoRo.Reporting.Constants.AlignmentH.Left, borderType:=RalnoRo.Reporting.Constants.AbstractBorderType.NoBorder, useBackgroundColour:=True)

        End If

    End Sub

#End Region

End Class
End Namespace
