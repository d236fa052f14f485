' Renders the real-property capital gain part of a data-submission report for one tax return. It
' first checks a question-screen result for the return. Only when that result holds data does it
' fetch the list of capital gain properties, add a grey heading and walk the property rows. For
' each row with an ID it loads the full property record and appends one caption/value
' NonBreakingTextSection per populated field, resolving type, currency and yes/no IDs to display
' names through further lookups. Every data-layer call must succeed and each lookup must return
' exactly one row, otherwise a CacheItemException is thrown and rendering stops. The method's only
' shared state is the report being built and the class fields describing the return, which feed
' every data call and caption.
Imports System.Drawing
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Sections
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Reports.DataSubmission.Template.Base
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Enums

Namespace Reports.DataSubmission.Template
  Partial Public Class Report
    Implements IReport



#Region "Sections - TaxReturn_CapitalGainProperty"

    ''' <summary>
    ''' Appends the capital gain property block to _report. It reads _taxReturnID for the data calls
    ''' and _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes and _workflowTypeID for every
    ''' caption, so those fields must already describe the current return when this runs. Sections
    ''' appear in exactly the order the checks below are written, so moving a block moves that field
    ''' in the printed report.
    ''' </summary>
    Private Sub TaxReturn_CapitalGainPropertyGrid()

      ' The question-screen lookup acts as a gate: the whole block is emitted only when this
      ' result has data. The screen is chosen by the literal 67 passed here. A failed call is
      ' turned into a CacheItemException rather than treated as empty, so a failure is never
      ' mistaken for "nothing to show".
      Dim _result = RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 67)
      If Not _result.Success Then
        Throw New CacheItemException(_result)
      End If

      ' An empty result means nothing is rendered at all, not even the heading, and the property
      ' list is never fetched.
      If Not _result.IsEmpty Then

        ' Fetches the list of property rows for the return. Only its ID column is used; each ID
        ' then drives a full record load inside the loop.
        Dim _result_Properties = RENNONOR.DataLayer.TaxCapitalGainProperty_SimpleList.Get(Nothing, _taxReturnID, False, False)
        If Not _result_Properties.Success Then
          Throw New CacheItemException(_result_Properties)
        End If

        ' The heading is added once, before the loop, so it still appears when the property list
        ' has zero rows. It is styled with the values 10, Color.Black and Color.LightGray, unlike
        ' the per-field sections below.
        _report.AddTextSection("Real Property Capital Gain Details", , , , True, False, 10, Color.Black, Color.LightGray)

        ' Rows are processed in the order the list returns them, which is the order the properties
        ' print.
        For Each row As DataRow In _result_Properties.Data.Rows
          ' Read as a nullable Integer so that a DBNull ID gives Nothing instead of throwing.
          Dim _taxCapitalGainPropertyID = row.Field(Of Integer?)(DAL.Silos.TaxCapitalGainProperty_SimpleList.Fields.TAXCAPITALGAINPROPERTYID)

          ' Rows without an ID are skipped entirely. That includes the disclaimer, spacer and
          ' separator added at the end of each property.
          If _taxCapitalGainPropertyID.HasValue Then

            ' Loads the full property record. The ID is read from the list row again here, which
            ' gives the same value as _taxCapitalGainPropertyID.
            Dim _result_1 = RENNONOR.DataLayer.TaxCapitalGainProperty.Get(row.Field(
                                                  Of Integer?)(
                                                  DAL.Silos.TaxCapitalGainProperty_SimpleList.Fields.
                                                               TAXCAPITALGAINPROPERTYID))
            ' A failed load throws at once, so the loop ends there and later properties are not
            ' rendered.
            If Not _result_1.Success Then
              Throw New CacheItemException(_result_1)
            End If

            ' Every field below reads Rows(0). A result with zero rows or several rows is
            ' therefore rejected here, rather than printing an arbitrary record or failing on the
            ' index.
            If Not _result_1.IsSingleRow Then
              Throw New CacheItemException(_result_1, True)
            End If

            ' Text fields use an IsNot Nothing test. Field(Of String) yields Nothing for DBNull,
            ' so blank database values are skipped. An empty string is not Nothing, however, and
            ' still prints a section with an empty value.
            If _result_1.Data.Rows(0).Field(Of String)(DAL.Silos.TaxCapitalGainProperty.Fields.PROPERTYFULLADDRESS) IsNot Nothing Then

              ' Each field goes into its own NonBreakingTextSection built for the report's page
              ' type. The caption paragraph is added with False and the value paragraph with True
              ' as the second argument, and that pattern repeats for every field below.
              Dim section_PROPERTYFULLADDRESS As New NonBreakingTextSection(_report.PageType)
              ' The caption is looked up by screen-control number together with the return's
              ' context values rather than hard-coded. Its wording can therefore vary with return
              ' type, year, spouse inclusion and workflow.
              Dim _sectionCaption_47342 = CaptionHelper.GetScreenControlCaption(47342, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True)
              section_PROPERTYFULLADDRESS.AddParagraph(_sectionCaption_47342, False)
              section_PROPERTYFULLADDRESS.AddParagraph(_result_1.Data.Rows(0).Field(Of String)(DAL.Silos.TaxCapitalGainProperty.Fields.PROPERTYFULLADDRESS), True)
              _report.AddSection(section_PROPERTYFULLADDRESS)

            End If

            ' Lookup-backed fields follow a second pattern. The stored ID is never printed; it is
            ' resolved to a name through its own data-layer call, checked for success and a single
            ' row, and the name is printed.
            If _result_1.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxCapitalGainProperty.Fields.TSJTYPEID).HasValue Then

              Dim section_TSJTYPEID As New NonBreakingTextSection(_report.PageType)
              Dim _sectionCaption_44637 = CaptionHelper.GetScreenControlCaption(44637, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True)
              section_TSJTYPEID.AddParagraph(_sectionCaption_44637, False)

              ' HasValue was checked just above, so this lookup is never called with Nothing from
              ' this path.
              Dim _result_2 = RENNONOR.DataLayer.TSJType.Get(_result_1.Data.Rows(0).Field(
                                                  Of Integer?)(
                                                  DAL.Silos.TaxCapitalGainProperty.Fields.
                                                               TSJTYPEID), False)
              If Not _result_2.Success Then
                Throw New CacheItemException(_result_2)
              End If
              ' An unknown or duplicated type ID stops the report with CacheItemException rather
              ' than printing a blank or arbitrary name.
              If Not _result_2.IsSingleRow Then
                Throw New CacheItemException(_result_2, True)
              End If

              section_TSJTYPEID.AddParagraph(_result_2.Data.Rows(0).Field(Of String)(DAL.Silos.TSJType.Fields.TSJTYPENAME), True)
              _report.AddSection(section_TSJTYPEID)

            End If

            ' Date fields are printed only when present. Reading Value is safe after the HasValue
            ' test.
            If _result_1.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxCapitalGainProperty.Fields.PURCHASEDATE).HasValue Then

              Dim section_PURCHASEDATE As New NonBreakingTextSection(_report.PageType)
              Dim _sectionCaption_37218 = CaptionHelper.GetScreenControlCaption(37218, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True)
              section_PURCHASEDATE.AddParagraph(_sectionCaption_37218, False)
              ' The date is converted with CStr and passed with the pattern {0:dd MMM yyyy} and
              ' the trailing flags False, True. Amount fields further down pass True, False
              ' instead, so a block moved from one kind of field to the other needs both the
              ' pattern and the flags changed.
              section_PURCHASEDATE.AddParagraph(CStr(_result_1.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxCapitalGainProperty.Fields.PURCHASEDATE).Value), True, Nothing, "{0:dd MMM yyyy}", False, True)
              _report.AddSection(section_PURCHASEDATE)

            End If

            ' Sale date is checked independently of purchase date, so a record may show either,
            ' both or neither.
            If _result_1.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxCapitalGainProperty.Fields.SALEDATE).HasValue Then

              Dim section_SALEDATE As New NonBreakingTextSection(_report.PageType)
              Dim _sectionCaption_37221 = CaptionHelper.GetScreenControlCaption(37221, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True)
              section_SALEDATE.AddParagraph(_sectionCaption_37221, False)
              section_SALEDATE.AddParagraph(CStr(_result_1.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxCapitalGainProperty.Fields.SALEDATE).Value), True, Nothing, "{0:dd MMM yyyy}", False, True)
              _report.AddSection(section_SALEDATE)

            End If

            ' The currency ID is resolved to its currency code. Currency.Get takes the ID first,
            ' followed by two False flags, whereas YNAnswer.Get further down takes False before
            ' the ID.
            If _result_1.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxCapitalGainProperty.Fields.CURRENCYID).HasValue Then

              Dim section_CURRENCYID As New NonBreakingTextSection(_report.PageType)
              Dim _sectionCaption_37215 = CaptionHelper.GetScreenControlCaption(37215, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True)
              section_CURRENCYID.AddParagraph(_sectionCaption_37215, False)

              Dim _result_3 = RENNONOR.DataLayer.Currency.Get(_result_1.Data.Rows(0).Field(
                                                  Of Integer?)(
                                                  DAL.Silos.TaxCapitalGainProperty.Fields.
                                                               CURRENCYID), False, False)
              If Not _result_3.Success Then
                Throw New CacheItemException(_result_3)
              End If
              ' A currency ID that does not match exactly one row throws, so the printed code
              ' always comes from a single matching record.
              If Not _result_3.IsSingleRow Then
                Throw New CacheItemException(_result_3, True)
              End If

              section_CURRENCYID.AddParagraph(_result_3.Data.Rows(0).Field(Of String)(DAL.Silos.Currency.Fields.CURRENCYCODE), True)
              _report.AddSection(section_CURRENCYID)

            End If

            ' Amounts are printed with {0:###,0.00}. Read as a .NET numeric pattern, it groups
            ' thousands and keeps two decimals: 1234567.5 becomes 1,234,567.50, and 0 becomes 0.00
            ' because of the 0 before the point.
            If _result_1.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxCapitalGainProperty.Fields.PURCHASEPRICE).HasValue Then

              Dim section_PURCHASEPRICE As New NonBreakingTextSection(_report.PageType)
              Dim _sectionCaption_37220 = CaptionHelper.GetScreenControlCaption(37220, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True)
              section_PURCHASEPRICE.AddParagraph(_sectionCaption_37220, False)
              ' As with dates, the Decimal is first turned into text with CStr, and the pattern is
              ' handed to AddParagraph alongside it.
              section_PURCHASEPRICE.AddParagraph(CStr(_result_1.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxCapitalGainProperty.Fields.PURCHASEPRICE).Value), True, Nothing, "{0:###,0.00}", True, False)
              _report.AddSection(section_PURCHASEPRICE)

            End If

            If _result_1.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxCapitalGainProperty.Fields.SALEPRICE).HasValue Then

              Dim section_SALEPRICE As New NonBreakingTextSection(_report.PageType)
              Dim _sectionCaption_37223 = CaptionHelper.GetScreenControlCaption(37223, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True)
              section_SALEPRICE.AddParagraph(_sectionCaption_37223, False)
              section_SALEPRICE.AddParagraph(CStr(_result_1.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxCapitalGainProperty.Fields.SALEPRICE).Value), True, Nothing, "{0:###,0.00}", True, False)
              _report.AddSection(section_SALEPRICE)

            End If

            ' Sale expenses appear twice: once as an amount here and once as free text in the next
            ' block. Each is shown only when its own column is set.
            If _result_1.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxCapitalGainProperty.Fields.SALEEXPENSEAMT).HasValue Then

              Dim section_SALEEXPENSEAMT As New NonBreakingTextSection(_report.PageType)
              Dim _sectionCaption_42681 = CaptionHelper.GetScreenControlCaption(42681, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True)
              section_SALEEXPENSEAMT.AddParagraph(_sectionCaption_42681, False)
              section_SALEEXPENSEAMT.AddParagraph(CStr(_result_1.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxCapitalGainProperty.Fields.SALEEXPENSEAMT).Value), True, Nothing, "{0:###,0.00}", True, False)
              _report.AddSection(section_SALEEXPENSEAMT)

            End If

            If _result_1.Data.Rows(0).Field(Of String)(DAL.Silos.TaxCapitalGainProperty.Fields.SALEEXPENSETEXT) IsNot Nothing Then

              Dim section_SALEEXPENSETEXT As New NonBreakingTextSection(_report.PageType)
              Dim _sectionCaption_42682 = CaptionHelper.GetScreenControlCaption(42682, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True)
              section_SALEEXPENSETEXT.AddParagraph(_sectionCaption_42682, False)
              section_SALEEXPENSETEXT.AddParagraph(_result_1.Data.Rows(0).Field(Of String)(DAL.Silos.TaxCapitalGainProperty.Fields.SALEEXPENSETEXT), True)
              _report.AddSection(section_SALEEXPENSETEXT)

            End If

            ' From here the exchange-rate and US dollar blocks pass Color.Blue for both caption
            ' and value. Earlier sections pass Nothing or no colour at all.
            If _result_1.Data.Rows(0).Field(Of String)(DAL.Silos.TaxCapitalGainProperty.Fields.COMPOSITEPURCHASEEXCHANGERATEDATETEXT) IsNot Nothing Then

              Dim section_COMPOSITEPURCHASEEXCHANGERATEDATETEXT As New NonBreakingTextSection(_report.PageType)
              Dim _sectionCaption_53372 = CaptionHelper.GetScreenControlCaption(53372, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True)
              section_COMPOSITEPURCHASEEXCHANGERATEDATETEXT.AddParagraph(_sectionCaption_53372, False, Color.Blue)
              section_COMPOSITEPURCHASEEXCHANGERATEDATETEXT.AddParagraph(_result_1.Data.Rows(0).Field(Of String)(DAL.Silos.TaxCapitalGainProperty.Fields.COMPOSITEPURCHASEEXCHANGERATEDATETEXT), True, Color.Blue)
              _report.AddSection(section_COMPOSITEPURCHASEEXCHANGERATEDATETEXT)

            End If

            ' The US dollar purchase price is shown only when the column holds a value. A missing
            ' conversion just omits the line, because nothing in this method computes it.
            If _result_1.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxCapitalGainProperty.Fields.USDPURCHASEPRICE).HasValue Then

              Dim section_USDPURCHASEPRICE As New NonBreakingTextSection(_report.PageType)
              Dim _sectionCaption_53390 = CaptionHelper.GetScreenControlCaption(53390, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True)
              section_USDPURCHASEPRICE.AddParagraph(_sectionCaption_53390, False, Color.Blue)
              section_USDPURCHASEPRICE.AddParagraph(CStr(_result_1.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxCapitalGainProperty.Fields.USDPURCHASEPRICE).Value), True, Color.Blue, "{0:###,0.00}", True, False)
              _report.AddSection(section_USDPURCHASEPRICE)

            End If

            If _result_1.Data.Rows(0).Field(Of String)(DAL.Silos.TaxCapitalGainProperty.Fields.COMPOSITESALEEXCHANGERATEDATETEXT) IsNot Nothing Then

              Dim section_COMPOSITESALEEXCHANGERATEDATETEXT As New NonBreakingTextSection(_report.PageType)
              Dim _sectionCaption_53373 = CaptionHelper.GetScreenControlCaption(53373, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True)
              section_COMPOSITESALEEXCHANGERATEDATETEXT.AddParagraph(_sectionCaption_53373, False, Color.Blue)
              section_COMPOSITESALEEXCHANGERATEDATETEXT.AddParagraph(_result_1.Data.Rows(0).Field(Of String)(DAL.Silos.TaxCapitalGainProperty.Fields.COMPOSITESALEEXCHANGERATEDATETEXT), True, Color.Blue)
              _report.AddSection(section_COMPOSITESALEEXCHANGERATEDATETEXT)

            End If

            ' Purchase-side and sale-side conversions are checked independently, so one can print
            ' without the other.
            If _result_1.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxCapitalGainProperty.Fields.USDSALEPRICE).HasValue Then

              Dim section_USDSALEPRICE As New NonBreakingTextSection(_report.PageType)
              Dim _sectionCaption_53391 = CaptionHelper.GetScreenControlCaption(53391, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True)
              section_USDSALEPRICE.AddParagraph(_sectionCaption_53391, False, Color.Blue)
              section_USDSALEPRICE.AddParagraph(CStr(_result_1.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxCapitalGainProperty.Fields.USDSALEPRICE).Value), True, Color.Blue, "{0:###,0.00}", True, False)
              _report.AddSection(section_USDSALEPRICE)

            End If

            If _result_1.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxCapitalGainProperty.Fields.USDSALEEXPENSEAMT).HasValue Then

              Dim section_USDSALEEXPENSEAMT As New NonBreakingTextSection(_report.PageType)
              Dim _sectionCaption_53551 = CaptionHelper.GetScreenControlCaption(53551, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True)
              section_USDSALEEXPENSEAMT.AddParagraph(_sectionCaption_53551, False, Color.Blue)
              section_USDSALEEXPENSEAMT.AddParagraph(CStr(_result_1.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxCapitalGainProperty.Fields.USDSALEEXPENSEAMT).Value), True, Color.Blue, "{0:###,0.00}", True, False)
              _report.AddSection(section_USDSALEEXPENSEAMT)

            End If

            ' Yes/no answers are stored as IDs and resolved through YNAnswer.Get to the answer
            ' name. Six yes/no fields in this method repeat this lookup, each making one
            ' data-layer call per property.
            If _result_1.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxCapitalGainProperty.Fields.PROPERTYIMPROVEMENTYNANSWERID).HasValue Then

              Dim section_PROPERTYIMPROVEMENTYNANSWERID As New NonBreakingTextSection(_report.PageType)
              Dim _sectionCaption_41383 = CaptionHelper.GetScreenControlCaption(41383, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True)
              section_PROPERTYIMPROVEMENTYNANSWERID.AddParagraph(_sectionCaption_41383, False)

              Dim _result_4 = RENNONOR.DataLayer.YNAnswer.Get(False, _result_1.Data.Rows(0).Field(
                                                  Of Integer?)(
                                                  DAL.Silos.TaxCapitalGainProperty.Fields.
                                                               PROPERTYIMPROVEMENTYNANSWERID), False)
              If Not _result_4.Success Then
                Throw New CacheItemException(_result_4)
              End If
              If Not _result_4.IsSingleRow Then
                Throw New CacheItemException(_result_4, True)
              End If

              section_PROPERTYIMPROVEMENTYNANSWERID.AddParagraph(_result_4.Data.Rows(0).Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True)
              _report.AddSection(section_PROPERTYIMPROVEMENTYNANSWERID)

            End If

            If _result_1.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxCapitalGainProperty.Fields.EVERRENTEDYNANSWERID).HasValue Then

              Dim section_EVERRENTEDYNANSWERID As New NonBreakingTextSection(_report.PageType)
              Dim _sectionCaption_37216 = CaptionHelper.GetScreenControlCaption(37216, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True)
              section_EVERRENTEDYNANSWERID.AddParagraph(_sectionCaption_37216, False)

              ' The rental day count below is gated on its own column, not on this answer. It can
              ' therefore appear whatever the ever-rented answer is, including when no answer is
              ' stored.
              Dim _result_5 = RENNONOR.DataLayer.YNAnswer.Get(False, _result_1.Data.Rows(0).Field(
                                                  Of Integer?)(
                                                  DAL.Silos.TaxCapitalGainProperty.Fields.
                                                               EVERRENTEDYNANSWERID), False)
              If Not _result_5.Success Then
                Throw New CacheItemException(_result_5)
              End If
              If Not _result_5.IsSingleRow Then
                Throw New CacheItemException(_result_5, True)
              End If

              section_EVERRENTEDYNANSWERID.AddParagraph(_result_5.Data.Rows(0).Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True)
              _report.AddSection(section_EVERRENTEDYNANSWERID)

            End If

            ' Rental days use {0:n0}, a grouped whole number with no decimals. Under a culture
            ' that groups with commas, 1234 would appear as 1,234.
            If _result_1.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxCapitalGainProperty.Fields.NOOFRENTALDAYS).HasValue Then

              Dim section_NOOFRENTALDAYS As New NonBreakingTextSection(_report.PageType)
              Dim _sectionCaption_42680 = CaptionHelper.GetScreenControlCaption(42680, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True)
              section_NOOFRENTALDAYS.AddParagraph(_sectionCaption_42680, False)
              section_NOOFRENTALDAYS.AddParagraph(CStr(_result_1.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxCapitalGainProperty.Fields.NOOFRENTALDAYS).Value), True, Nothing, "{0:n0}", True, False)
              _report.AddSection(section_NOOFRENTALDAYS)

            End If

            ' The primary residence, other sale and home exclusion answers print independently; no
            ' answer suppresses another.
            If _result_1.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxCapitalGainProperty.Fields.PRIMARYRESIDENCEYNANSWERID).HasValue Then

              Dim section_PRIMARYRESIDENCEYNANSWERID As New NonBreakingTextSection(_report.PageType)
              Dim _sectionCaption_37744 = CaptionHelper.GetScreenControlCaption(37744, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True)
              section_PRIMARYRESIDENCEYNANSWERID.AddParagraph(_sectionCaption_37744, False)

              Dim _result_6 = RENNONOR.DataLayer.YNAnswer.Get(False, _result_1.Data.Rows(0).Field(
                                                  Of Integer?)(
                                                  DAL.Silos.TaxCapitalGainProperty.Fields.
                                                               PRIMARYRESIDENCEYNANSWERID), False)
              If Not _result_6.Success Then
                Throw New CacheItemException(_result_6)
              End If
              If Not _result_6.IsSingleRow Then
                Throw New CacheItemException(_result_6, True)
              End If

              section_PRIMARYRESIDENCEYNANSWERID.AddParagraph(_result_6.Data.Rows(0).Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True)
              _report.AddSection(section_PRIMARYRESIDENCEYNANSWERID)

            End If

            If _result_1.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxCapitalGainProperty.Fields.OTHERSALEYNANSWERID).HasValue Then

              Dim section_OTHERSALEYNANSWERID As New NonBreakingTextSection(_report.PageType)
              Dim _sectionCaption_37743 = CaptionHelper.GetScreenControlCaption(37743, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True)
              section_OTHERSALEYNANSWERID.AddParagraph(_sectionCaption_37743, False)

              Dim _result_7 = RENNONOR.DataLayer.YNAnswer.Get(False, _result_1.Data.Rows(0).Field(
                                                  Of Integer?)(
                                                  DAL.Silos.TaxCapitalGainProperty.Fields.
                                                               OTHERSALEYNANSWERID), False)
              If Not _result_7.Success Then
                Throw New CacheItemException(_result_7)
              End If
              If Not _result_7.IsSingleRow Then
                Throw New CacheItemException(_result_7, True)
              End If

              section_OTHERSALEYNANSWERID.AddParagraph(_result_7.Data.Rows(0).Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True)
              _report.AddSection(section_OTHERSALEYNANSWERID)

            End If

            If _result_1.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxCapitalGainProperty.Fields.HOMEEXCLUSIONYNANSWERID).HasValue Then

              Dim section_HOMEEXCLUSIONYNANSWERID As New NonBreakingTextSection(_report.PageType)
              Dim _sectionCaption_37742 = CaptionHelper.GetScreenControlCaption(37742, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True)
              section_HOMEEXCLUSIONYNANSWERID.AddParagraph(_sectionCaption_37742, False)

              Dim _result_8 = RENNONOR.DataLayer.YNAnswer.Get(False, _result_1.Data.Rows(0).Field(
                                                  Of Integer?)(
                                                  DAL.Silos.TaxCapitalGainProperty.Fields.
                                                               HOMEEXCLUSIONYNANSWERID), False)
              If Not _result_8.Success Then
                Throw New CacheItemException(_result_8)
              End If
              If Not _result_8.IsSingleRow Then
                Throw New CacheItemException(_result_8, True)
              End If

              section_HOMEEXCLUSIONYNANSWERID.AddParagraph(_result_8.Data.Rows(0).Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True)
              _report.AddSection(section_HOMEEXCLUSIONYNANSWERID)

            End If

            ' The settlement answer does not gate the settlement currency, amount or date sections
            ' below. Each of those checks only its own column.
            If _result_1.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxCapitalGainProperty.Fields.SETTLEMENTYNANSWERID).HasValue Then

              Dim section_SETTLEMENTYNANSWERID As New NonBreakingTextSection(_report.PageType)
              Dim _sectionCaption_47347 = CaptionHelper.GetScreenControlCaption(47347, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True)
              section_SETTLEMENTYNANSWERID.AddParagraph(_sectionCaption_47347, False)

              Dim _result_9 = RENNONOR.DataLayer.YNAnswer.Get(False, _result_1.Data.Rows(0).Field(
                                                  Of Integer?)(
                                                  DAL.Silos.TaxCapitalGainProperty.Fields.
                                                               SETTLEMENTYNANSWERID), False)
              If Not _result_9.Success Then
                Throw New CacheItemException(_result_9)
              End If
              If Not _result_9.IsSingleRow Then
                Throw New CacheItemException(_result_9, True)
              End If

              section_SETTLEMENTYNANSWERID.AddParagraph(_result_9.Data.Rows(0).Field(Of String)(DAL.Silos.YNAnswer.Fields.YNANSWERNAME), True)
              _report.AddSection(section_SETTLEMENTYNANSWERID)

            End If

            ' The mortgage and settlement fields follow. Each is gated on its own column, so a
            ' partly filled mortgage record shows only the parts that are set.
            If _result_1.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxCapitalGainProperty.Fields.MORTGAGEORIGINATIONDATE).HasValue Then

              Dim section_MORTGAGEORIGINATIONDATE As New NonBreakingTextSection(_report.PageType)
              Dim _sectionCaption_53336 = CaptionHelper.GetScreenControlCaption(53336, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True)
              section_MORTGAGEORIGINATIONDATE.AddParagraph(_sectionCaption_53336, False)
              section_MORTGAGEORIGINATIONDATE.AddParagraph(CStr(_result_1.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxCapitalGainProperty.Fields.MORTGAGEORIGINATIONDATE).Value), True, Nothing, "{0:dd MMM yyyy}", False, True)
              _report.AddSection(section_MORTGAGEORIGINATIONDATE)

            End If

            ' The settlement currency is a separate lookup from the currency resolved above and
            ' may print a different code.
            If _result_1.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxCapitalGainProperty.Fields.SETTLEMENTCURRENCYID).HasValue Then

              Dim section_SETTLEMENTCURRENCYID As New NonBreakingTextSection(_report.PageType)
              Dim _sectionCaption_47345 = CaptionHelper.GetScreenControlCaption(47345, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True)
              section_SETTLEMENTCURRENCYID.AddParagraph(_sectionCaption_47345, False)

              Dim _result_10 = RENNONOR.DataLayer.Currency.Get(_result_1.Data.Rows(0).Field(
                                                  Of Integer?)(
                                                  DAL.Silos.TaxCapitalGainProperty.Fields.
                                                               SETTLEMENTCURRENCYID), False, False)
              If Not _result_10.Success Then
                Throw New CacheItemException(_result_10)
              End If
              If Not _result_10.IsSingleRow Then
                Throw New CacheItemException(_result_10, True)
              End If

              section_SETTLEMENTCURRENCYID.AddParagraph(_result_10.Data.Rows(0).Field(Of String)(DAL.Silos.Currency.Fields.CURRENCYCODE), True)
              _report.AddSection(section_SETTLEMENTCURRENCYID)

            End If

            If _result_1.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxCapitalGainProperty.Fields.SETTLEMENTAMT).HasValue Then

              Dim section_SETTLEMENTAMT As New NonBreakingTextSection(_report.PageType)
              Dim _sectionCaption_47344 = CaptionHelper.GetScreenControlCaption(47344, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True)
              section_SETTLEMENTAMT.AddParagraph(_sectionCaption_47344, False)
              section_SETTLEMENTAMT.AddParagraph(CStr(_result_1.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxCapitalGainProperty.Fields.SETTLEMENTAMT).Value), True, Nothing, "{0:###,0.00}", True, False)
              _report.AddSection(section_SETTLEMENTAMT)

            End If

            ' The settlement date uses the same date pattern and flags as the purchase and sale
            ' dates.
            If _result_1.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxCapitalGainProperty.Fields.SETTLEMENTDATE).HasValue Then

              Dim section_SETTLEMENTDATE As New NonBreakingTextSection(_report.PageType)
              Dim _sectionCaption_47346 = CaptionHelper.GetScreenControlCaption(47346, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True)
              section_SETTLEMENTDATE.AddParagraph(_sectionCaption_47346, False)
              section_SETTLEMENTDATE.AddParagraph(CStr(_result_1.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxCapitalGainProperty.Fields.SETTLEMENTDATE).Value), True, Nothing, "{0:dd MMM yyyy}", False, True)
              _report.AddSection(section_SETTLEMENTDATE)

            End If

            If _result_1.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxCapitalGainProperty.Fields.MORTGAGELASTNEGOTIATEDDATE).HasValue Then

              Dim section_MORTGAGELASTNEGOTIATEDDATE As New NonBreakingTextSection(_report.PageType)
              Dim _sectionCaption_47343 = CaptionHelper.GetScreenControlCaption(47343, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True)
              section_MORTGAGELASTNEGOTIATEDDATE.AddParagraph(_sectionCaption_47343, False)
              section_MORTGAGELASTNEGOTIATEDDATE.AddParagraph(CStr(_result_1.Data.Rows(0).Field(Of Date?)(DAL.Silos.TaxCapitalGainProperty.Fields.MORTGAGELASTNEGOTIATEDDATE).Value), True, Nothing, "{0:dd MMM yyyy}", False, True)
              _report.AddSection(section_MORTGAGELASTNEGOTIATEDDATE)

            End If

            ' Unlike every other field, this section has no null check and is always added.
            ' Field(Of Boolean) is non-nullable, so a DBNull in this column throws
            ' InvalidCastException, and CStr renders the value as True or False.
            Dim section_ISOWNED2YEARS As New NonBreakingTextSection(_report.PageType)
            Dim _sectionCaption_47484 = CaptionHelper.GetScreenControlCaption(47484, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True)
            section_ISOWNED2YEARS.AddParagraph(_sectionCaption_47484, False, Color.Blue)
            section_ISOWNED2YEARS.AddParagraph(CStr(_result_1.Data.Rows(0).Field(Of Boolean)(DAL.Silos.TaxCapitalGainProperty.Fields.ISOWNED2YEARS)), True, Color.Blue)
            _report.AddSection(section_ISOWNED2YEARS)

            ' The mortgage-origination and settlement exchange-rate text and US dollar amounts
            ' close the record, again in blue.
            If _result_1.Data.Rows(0).Field(Of String)(DAL.Silos.TaxCapitalGainProperty.Fields.COMPOSITEMORTGAGEORIGINATIONEXCHANGERATEDATETEXT) IsNot Nothing Then

              Dim section_COMPOSITEMORTGAGEORIGINATIONEXCHANGERATEDATETEXT As New NonBreakingTextSection(_report.PageType)
              Dim _sectionCaption_53410 = CaptionHelper.GetScreenControlCaption(53410, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True)
              section_COMPOSITEMORTGAGEORIGINATIONEXCHANGERATEDATETEXT.AddParagraph(_sectionCaption_53410, False, Color.Blue)
              section_COMPOSITEMORTGAGEORIGINATIONEXCHANGERATEDATETEXT.AddParagraph(_result_1.Data.Rows(0).Field(Of String)(DAL.Silos.TaxCapitalGainProperty.Fields.COMPOSITEMORTGAGEORIGINATIONEXCHANGERATEDATETEXT), True, Color.Blue)
              _report.AddSection(section_COMPOSITEMORTGAGEORIGINATIONEXCHANGERATEDATETEXT)

            End If

            If _result_1.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxCapitalGainProperty.Fields.USDMORTGAGEORIGINATIONAMT).HasValue Then

              Dim section_USDMORTGAGEORIGINATIONAMT As New NonBreakingTextSection(_report.PageType)
              Dim _sectionCaption_53412 = CaptionHelper.GetScreenControlCaption(53412, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True)
              section_USDMORTGAGEORIGINATIONAMT.AddParagraph(_sectionCaption_53412, False, Color.Blue)
              section_USDMORTGAGEORIGINATIONAMT.AddParagraph(CStr(_result_1.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxCapitalGainProperty.Fields.USDMORTGAGEORIGINATIONAMT).Value), True, Color.Blue, "{0:###,0.00}", True, False)
              _report.AddSection(section_USDMORTGAGEORIGINATIONAMT)

            End If

            If _result_1.Data.Rows(0).Field(Of String)(DAL.Silos.TaxCapitalGainProperty.Fields.COMPOSITESETTLEMENTEXCHANGERATEDATETEXT) IsNot Nothing Then

              Dim section_COMPOSITESETTLEMENTEXCHANGERATEDATETEXT As New NonBreakingTextSection(_report.PageType)
              Dim _sectionCaption_53411 = CaptionHelper.GetScreenControlCaption(53411, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True)
              section_COMPOSITESETTLEMENTEXCHANGERATEDATETEXT.AddParagraph(_sectionCaption_53411, False, Color.Blue)
              section_COMPOSITESETTLEMENTEXCHANGERATEDATETEXT.AddParagraph(_result_1.Data.Rows(0).Field(Of String)(DAL.Silos.TaxCapitalGainProperty.Fields.COMPOSITESETTLEMENTEXCHANGERATEDATETEXT), True, Color.Blue)
              _report.AddSection(section_COMPOSITESETTLEMENTEXCHANGERATEDATETEXT)

            End If

            ' Same blue amount pattern; the settlement amount and its difference below are
            ' separate columns, each checked on its own.
            If _result_1.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxCapitalGainProperty.Fields.USDSETTLEMENTAMT).HasValue Then

              Dim section_USDSETTLEMENTAMT As New NonBreakingTextSection(_report.PageType)
              Dim _sectionCaption_53413 = CaptionHelper.GetScreenControlCaption(53413, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True)
              section_USDSETTLEMENTAMT.AddParagraph(_sectionCaption_53413, False, Color.Blue)
              section_USDSETTLEMENTAMT.AddParagraph(CStr(_result_1.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxCapitalGainProperty.Fields.USDSETTLEMENTAMT).Value), True, Color.Blue, "{0:###,0.00}", True, False)
              _report.AddSection(section_USDSETTLEMENTAMT)

            End If

            ' The settlement difference uses the same amount pattern, so a negative value keeps
            ' its minus sign: -250 is shown as -250.00.
            If _result_1.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxCapitalGainProperty.Fields.USDSETTLEMENTAMTDIFF).HasValue Then

              Dim section_USDSETTLEMENTAMTDIFF As New NonBreakingTextSection(_report.PageType)
              Dim _sectionCaption_53414 = CaptionHelper.GetScreenControlCaption(53414, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True)
              section_USDSETTLEMENTAMTDIFF.AddParagraph(_sectionCaption_53414, False, Color.Blue)
              section_USDSETTLEMENTAMTDIFF.AddParagraph(CStr(_result_1.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxCapitalGainProperty.Fields.USDSETTLEMENTAMTDIFF).Value), True, Color.Blue, "{0:###,0.00}", True, False)
              _report.AddSection(section_USDSETTLEMENTAMTDIFF)

            End If

            ' This note is added after every property that has an ID, not once for the whole
            ' block, so a return with three such properties prints it three times. It is blue to
            ' match the converted figures.
            _report.AddTextSection("US$ conversions are made at the IRS standard exchange rate. Spot rates (e.g. for capital gains) will be reviewed as we process your tax return.", , , , False, False, Nothing, Color.Blue)
            ' One unit of vertical space separates the note from whatever follows.
            _report.AddVerticalSpacerSection(1)

            ' A vertical line is added only when GeneralHelpers.IsNotLast returns True for the
            ' current list row. It comes after the spacer, so the spacing is the same whether or
            ' not a line follows.
            If GeneralHelpers.IsNotLast(row) Then
              _report.AddVerticalLineSection()
            End If

          End If
        Next

      End If

    End Sub

#End Region


  End Class
End Namespace
