' Builds the report's non-US capital gain block for the current tax return. The block appears only
' when the question-screen lookup for the return succeeds and is not empty. The capital gain
' simple list supplies one ID per gain, and each ID is loaded in full. Every populated field then
' becomes a caption-and-value pair, with type, country and currency IDs turned into names or codes
' by their own lookups. Captions come from GetScreenControlCaption, which is keyed by the Report's
' client, return type, tax year, spouse and workflow fields. Each record closes with a notice, a
' spacer, and a dividing line unless it is the last row.
Imports System.Data.DataTableExtensions
Imports System.Drawing
Imports System.Runtime.CompilerServices
Imports RalnoRo.Reporting.RalnoRoInterfaceItems
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Items
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports TELRAREL.Common.DAL.Framework
Imports CacheItem = TELRAREL.Common.DAL.Framework.CacheItem
Imports TELRAREL.Common.DAL.PRD_TELRAREL
Imports TELRAREL.Common.DAL.Silos.ScreenControl
Imports TELRAREL.Common.DAL.Silos.TaxCapitalGain
Imports TELRAREL.Common.DAL.Silos.TaxCapitalGain_SimpleList
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.CaptionHelper
Imports TELRAREL.Common.Helpers.Queries
Imports TELRAREL.Common.Reports.DataSubmission.Template
Imports TELRAREL.Common.Structures

Namespace Reports.DataSubmission.Template
    Partial Public Class Report

#Region " Fields "


#End Region

#Region " ReportSections "
        ''' <summary>
        ''' Relies on _taxReturnID, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes and
        ''' _workflowTypeID already being set on the Report, because every data read and caption
        ''' below is keyed by them.
        ''' </summary>
        Private Sub TaxReturn_NonUSCapitalGainNonPropertyGrid()
            Dim capGain As CacheItem = DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 65)
            ' A failed read throws instead of skipping the block. A successful but empty result
            ' leaves the whole block out, heading included.
            If Not capGain.Success Then Throw New CacheItemException(capGain)
            If Not capGain.IsEmpty Then
                ' The list carries only IDs, so N gains cost N further record reads, plus one
                ' lookup per populated type, country and currency field.
                Dim capGainNonProperty As CacheItem = DataLayer.TaxCapitalGain_SimpleList.Get(_taxReturnID)
                If Not capGainNonProperty.Success Then Throw New CacheItemException(capGainNonProperty)

                ' The heading is added once, before the loop, so it still appears with nothing
                ' under it when the list has no rows or none with an ID.
                _report.AddTextSection("Non-US Capital Gain Details", Nothing, , , True, False, 10, Color.Black, Color.LightGray)
                For Each row As DataRow In capGainNonProperty.Data.Rows
                    ' Rows with a null ID are passed over entirely, with no notice, spacer or
                    ' dividing line.
                    If row.Field(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxCapitalGain_SimpleList.Fields.TAXCAPITALGAINID).HasValue Then

                        Dim bankAcc As CacheItem = DataLayer.TaxCapitalGain.Get(row.Field(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxCapitalGain_SimpleList.Fields.TAXCAPITALGAINID))
                        If Not bankAcc.Success Then Throw New CacheItemException(bankAcc)
                        ' Requiring exactly one row makes every Rows(0) read below valid; zero or
                        ' several matching rows throw instead.
                        If Not bankAcc.IsSingleRow Then Throw New CacheItemException(bankAcc, True)
                        ' Every field follows the same pattern: test for null, build a
                        ' NonBreakingTextSection from the caption paragraph and then the value
                        ' paragraph, and add it to the report. The order of these If blocks is the
                        ' order the pairs print in. String fields are tested only against Nothing,
                        ' so an empty string still produces a pair.
                        If bankAcc.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.TaxCapitalGain.Fields.SHARENAME) IsNot Nothing Then
                            Dim sharName As New NonBreakingTextSection(_report.PageType, False)
                            sharName.AddParagraph(GetScreenControlCaption(37207, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), False)
                            sharName.AddParagraph(bankAcc.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.TaxCapitalGain.Fields.SHARENAME))
                            _report.AddSection(sharName)
                        End If
                        ' The quantity is a nullable Decimal, so a zero quantity still prints,
                        ' while a null one is skipped.
                        If bankAcc.Data.Rows(0).Field(Of Decimal?)(TELRAREL.Common.DAL.Silos.TaxCapitalGain.Fields.SHAREQTY).HasValue Then
                            Dim nOShares As New NonBreakingTextSection(_report.PageType, False)
                            nOShares.AddParagraph(GetScreenControlCaption(37208, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), False)
                            ' Under .NET custom numeric rules, {0:###,0.###} shows 1234.5 as
                            ' 1,234.5 and 2 as 2. How AddParagraph applies it to the CStr text is
                            ' decided inside AddParagraph.
                            nOShares.AddParagraph(CStr(bankAcc.Data.Rows(0).Field(Of Decimal?)(TELRAREL.Common.DAL.Silos.TaxCapitalGain.Fields.SHAREQTY).Value), True, Nothing, "{0:###,0.###}", True)
                            _report.AddSection(nOShares)
                        End If
                        ' The type is stored as an ID and is printed as its name from the TSJType
                        ' lookup, which has the same Success and single-row guards as the record
                        ' read.
                        If bankAcc.Data.Rows(0).Field(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxCapitalGain.Fields.TSJTYPEID).HasValue Then
                            Dim qualDivEnt As New NonBreakingTextSection(_report.PageType, False)
                            qualDivEnt.AddParagraph(GetScreenControlCaption(44449, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), False)
                            ' The nullable ID is passed straight in; the HasValue test above means
                            ' it is never null here.
                            Dim TSJtypeItems As CacheItem = DataLayer.TSJType.Get(bankAcc.Data.Rows(0).Field(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxCapitalGain.Fields.TSJTYPEID), False)
                            If Not TSJtypeItems.Success Then Throw New CacheItemException(TSJtypeItems)
                            If Not TSJtypeItems.IsSingleRow Then Throw New CacheItemException(TSJtypeItems, True)
                            qualDivEnt.AddParagraph(TSJtypeItems.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.TSJType.Fields.TSJTYPENAME))
                            _report.AddSection(qualDivEnt)
                        End If
                        If bankAcc.Data.Rows(0).Field(Of Date?)(TELRAREL.Common.DAL.Silos.TaxCapitalGain.Fields.PURCHASEDATE).HasValue Then
                            Dim purDate As New NonBreakingTextSection(_report.PageType, False)
                            purDate.AddParagraph(GetScreenControlCaption(37201, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), False)
                            ' The date goes through CStr, which uses the current culture, together
                            ' with a day, abbreviated-month and four-digit-year format for
                            ' AddParagraph to apply.
                            purDate.AddParagraph(CStr(bankAcc.Data.Rows(0).Field(Of Date?)(TELRAREL.Common.DAL.Silos.TaxCapitalGain.Fields.PURCHASEDATE).Value), True, Nothing, "{0:dd MMM yyyy}", False, True)
                            _report.AddSection(purDate)
                        End If
                        If bankAcc.Data.Rows(0).Field(Of Date?)(TELRAREL.Common.DAL.Silos.TaxCapitalGain.Fields.SALEDATE).HasValue Then
                            Dim saleDate As New NonBreakingTextSection(_report.PageType, False)
                            saleDate.AddParagraph(GetScreenControlCaption(37204, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), False)
                            ' The sale date mirrors the purchase date: the same format and the
                            ' same trailing flags.
                            saleDate.AddParagraph(CStr(bankAcc.Data.Rows(0).Field(Of Date?)(TELRAREL.Common.DAL.Silos.TaxCapitalGain.Fields.SALEDATE).Value), True, Nothing, "{0:dd MMM yyyy}", False, True)
                            _report.AddSection(saleDate)
                        End If
                        If bankAcc.Data.Rows(0).Field(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxCapitalGain.Fields.COUNTRYID).HasValue Then
                            Dim country As New NonBreakingTextSection(_report.PageType, False)
                            country.AddParagraph(GetScreenControlCaption(44448, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), False)
                            ' The country is printed by name. A missing or duplicate country row
                            ' throws, so a stale COUNTRYID stops the whole report section.
                            Dim countryItems As CacheItem = DataLayer.Country.Get(bankAcc.Data.Rows(0).Field(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxCapitalGain.Fields.COUNTRYID), False, False, False)
                            If Not countryItems.Success Then Throw New CacheItemException(countryItems)
                            If Not countryItems.IsSingleRow Then Throw New CacheItemException(countryItems, True)
                            country.AddParagraph(countryItems.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.Country.Fields.COUNTRYNAME))
                            _report.AddSection(country)
                        End If
                        If bankAcc.Data.Rows(0).Field(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxCapitalGain.Fields.CURRENCYID).HasValue Then
                            Dim bankAccCurYin As New NonBreakingTextSection(_report.PageType, False)
                            bankAccCurYin.AddParagraph(GetScreenControlCaption(37200, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), False)
                            ' The currency is printed as its code rather than its name, from the
                            ' Currency lookup with the same guards.
                            Dim cur As CacheItem = DataLayer.Currency.Get(bankAcc.Data.Rows(0).Field(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxCapitalGain.Fields.CURRENCYID), False, False)
                            If Not cur.Success Then Throw New CacheItemException(cur)
                            If Not cur.IsSingleRow Then Throw New CacheItemException(cur, True)
                            bankAccCurYin.AddParagraph(cur.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.Currency.Fields.CURRENCYCODE))
                            _report.AddSection(bankAccCurYin)
                        End If
                        If bankAcc.Data.Rows(0).Field(Of Decimal?)(TELRAREL.Common.DAL.Silos.TaxCapitalGain.Fields.PURCHASEPRICE).HasValue Then
                            Dim purPrice As New NonBreakingTextSection(_report.PageType, False)
                            purPrice.AddParagraph(GetScreenControlCaption(37203, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), False)
                            ' The {0:###,0.00} format always keeps two decimals with thousands
                            ' grouping, so 1234.5 is shown as 1,234.50 and 0 as 0.00.
                            purPrice.AddParagraph(CStr(bankAcc.Data.Rows(0).Field(Of Decimal?)(TELRAREL.Common.DAL.Silos.TaxCapitalGain.Fields.PURCHASEPRICE).Value), True, Nothing, "{0:###,0.00}", True)
                            _report.AddSection(purPrice)
                        End If
                        If bankAcc.Data.Rows(0).Field(Of Decimal?)(TELRAREL.Common.DAL.Silos.TaxCapitalGain.Fields.SALEPRICE).HasValue Then
                            Dim salPrice As New NonBreakingTextSection(_report.PageType, False)
                            salPrice.AddParagraph(GetScreenControlCaption(37206, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), False)
                            salPrice.AddParagraph(CStr(bankAcc.Data.Rows(0).Field(Of Decimal?)(TELRAREL.Common.DAL.Silos.TaxCapitalGain.Fields.SALEPRICE).Value), True, Nothing, "{0:###,0.00}", True)
                            _report.AddSection(salPrice)
                        End If
                        ' The composite exchange-rate text is stored ready-made and printed as is.
                        ' The caption is printed in blue along with the value, which sets the US$
                        ' figures apart from the entered ones.
                        If bankAcc.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.TaxCapitalGain.Fields.COMPOSITEPURCHASEEXCHANGERATEDATETEXT) IsNot Nothing Then
                            Dim gainYear As New NonBreakingTextSection(_report.PageType, False)
                            gainYear.AddParagraph(GetScreenControlCaption(53392, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), False, Color.Blue)
                            gainYear.AddParagraph(bankAcc.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.TaxCapitalGain.Fields.COMPOSITEPURCHASEEXCHANGERATEDATETEXT), True, Color.Blue)
                            _report.AddSection(gainYear)
                        End If
                        ' The US$ purchase price is printed only when stored; nothing here
                        ' computes it from the price and rate.
                        If bankAcc.Data.Rows(0).Field(Of Decimal?)(TELRAREL.Common.DAL.Silos.TaxCapitalGain.Fields.USDPURCHASEPRICE).HasValue Then
                            Dim USDpurPrice As New NonBreakingTextSection(_report.PageType, False)
                            USDpurPrice.AddParagraph(GetScreenControlCaption(53394, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), False, Color.Blue)
                            USDpurPrice.AddParagraph(CStr(bankAcc.Data.Rows(0).Field(Of Decimal?)(TELRAREL.Common.DAL.Silos.TaxCapitalGain.Fields.USDPURCHASEPRICE).Value), True, Color.Blue, "{0:###,0.00}", True)
                            _report.AddSection(USDpurPrice)
                        End If
                        ' The sale-side rate text pairs with the purchase-side one above, using
                        ' the same colour and the same null test.
                        If bankAcc.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.TaxCapitalGain.Fields.COMPOSITESALEEXCHANGERATEDATETEXT) IsNot Nothing Then
                            Dim saleYear As New NonBreakingTextSection(_report.PageType, False)
                            saleYear.AddParagraph(GetScreenControlCaption(53393, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), False, Color.Blue)
                            saleYear.AddParagraph(bankAcc.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.TaxCapitalGain.Fields.COMPOSITESALEEXCHANGERATEDATETEXT), True, Color.Blue)
                            _report.AddSection(saleYear)
                        End If
                        ' The US$ sale price uses the same two-decimal format as the local prices,
                        ' so both sides line up when compared.
                        If bankAcc.Data.Rows(0).Field(Of Decimal?)(TELRAREL.Common.DAL.Silos.TaxCapitalGain.Fields.USDSALEPRICE).HasValue Then
                            Dim usdSalePrice As New NonBreakingTextSection(_report.PageType, False)
                            usdSalePrice.AddParagraph(GetScreenControlCaption(53395, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID), False, Color.Blue)
                            usdSalePrice.AddParagraph(CStr(bankAcc.Data.Rows(0).Field(Of Decimal?)(TELRAREL.Common.DAL.Silos.TaxCapitalGain.Fields.USDSALEPRICE).Value), True, Color.Blue, "{0:###,0.00}", True)
                            _report.AddSection(usdSalePrice)
                        End If
                        ' This notice is added after every record, even one with no US$ or
                        ' exchange-rate fields populated.
                        _report.AddTextSection("US$ conversions are made at the IRS standard exchange rate. Spot rates (e.g. for capital gains) will be reviewed as we process your tax return.", Nothing, , , , , , Color.Blue)
                        ' A one-unit spacer follows every record, whether or not a dividing line
                        ' comes after it.
                        _report.AddVerticalSpacerSection(1)
                        ' IsNotLast(row) suppresses the dividing line after the final row so the
                        ' block does not end with a stray rule. The spacer above is still added.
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
