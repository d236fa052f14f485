' Adds a non-US dividend income block for the current tax return to `_report`. A question screen
' record acts as a gate: if it is empty, nothing is written. Otherwise a grey heading is added.
' Then, for each listed dividend that has an id, the full dividend record is loaded and each
' populated field is written as its own caption/value section. Type, country and currency keys are
' turned into display text by further lookups. Any failed or non-single-row lookup throws a
' `CacheItemException` and stops the output part way. The code reads the class fields `_report`,
' `_taxReturnID`, `_clientID`, `_taxReturnTypeID`, `_taxYear`, `_inclSpouse_IsYes` and
' `_workflowTypeID`, which must be set before the call.
Imports System.Drawing

Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Sections

Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.BLL.Interfaces

Namespace Reports.DataSubmission.Template

    Partial Public Class Report
        Implements RalnoRo.Reporting.Interfaces.IReport


#Region " Class Declarations, Constructor and Main Methods "

#End Region

#Region " Non-US Dividend Income "

        ''' <summary>
        ''' Runs in a fixed order: screen gate, list fetch, heading, then one block per dividend.
        ''' The heading is written only after both fetches succeed, so a data error never leaves a
        ''' heading with no content.
        ''' </summary>
        Private Sub TaxReturn_NonUSDividendGrid()

            ' Only whether the screen result is empty is used here. None of its data is read, so
            ' an empty result skips the whole section, heading included.
            Dim ciScreen = DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 57)

            ' A failed fetch throws instead of falling through to the emptiness check. This way a
            ' data-access failure is never mistaken for "no screen data".
            If Not ciScreen.Success Then Throw New Structures.CacheItemException(ciScreen)

            If ciScreen.IsEmpty Then
                Exit Sub
            End If

            ' `ci` is reused by every field block. Each block assigns a fresh section before
            ' adding it, so no section object is added to the report twice.
            Dim ci As RalnoRo.Reporting.Interfaces.IReportSection

            ' The list supplies only dividend ids. The detail for each entry comes from a separate
            ' `TaxDividend` fetch inside the loop.
            Dim ciGrid = DataLayer.TaxDividend_NonUSSimpleList.Get(_taxReturnID)

            If Not ciGrid.Success Then Throw New Structures.CacheItemException(ciGrid)

            ' Added before the loop, so the heading still appears when the list has no rows or
            ' when every row lacks an id.
            _report.AddTextSection("Non-US Dividend Income Details", bDrawBorderAndFill:=True, fontSize:=10, fontColor:=Color.Black, bgcolor:=Color.LightGray)

            For Each dr As DataRow In ciGrid.Data.Rows
                ' Rows with a null `TaxDividendID` are skipped completely, including their
                ' disclaimer, spacer and separator.
                If dr.Field(Of Integer?)(DAL.Silos.TaxDividend_NonUSSimpleList.Fields.TaxDividendID) IsNot Nothing Then

                    Dim measure = DataLayer.TaxDividend.Get(dr.Field(Of Integer?)(DAL.Silos.TaxDividend_NonUSSimpleList.Fields.TaxDividendID))

                    If Not measure.Success Then Throw New Structures.CacheItemException(measure)
                    ' Everything below reads only `Rows(0)`, so a missing or duplicated dividend
                    ' record throws rather than showing the wrong data.
                    If Not measure.IsSingleRow Then Throw New Structures.CacheItemException(measure, True)

                    ' Each block follows the same pattern: a caption paragraph (second argument
                    ' `False`) then the value paragraph (`True`), grouped in one section. Only
                    ' non-null values are written; an empty payer name is not null and still
                    ' produces a section.
                    If measure.Data.Rows(0).Field(Of String)(DAL.Silos.TaxDividend.Fields.PAYERNAME) IsNot Nothing Then
                        ci = New NonBreakingTextSection(_report.PageType)
                        ' Caption text is resolved through `CaptionHelper` with the client, return
                        ' type, tax year, spouse flag and workflow type, rather than being written
                        ' as a literal.
                        DirectCast(ci, NonBreakingTextSection).AddParagraph(CaptionHelper.GetScreenControlCaption(37130, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
                        DirectCast(ci, NonBreakingTextSection).AddParagraph(measure.Data.Rows(0).Field(Of String)(DAL.Silos.TaxDividend.Fields.PAYERNAME), True)
                        _report.AddSection(ci)
                    End If

                    ' The stored value is a key, not display text. The shown name comes from a
                    ' `TSJType` lookup, and a key with no matching row throws.
                    If measure.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxDividend.Fields.TsjTypeID) IsNot Nothing Then
                        ci = New NonBreakingTextSection(_report.PageType)
                        DirectCast(ci, NonBreakingTextSection).AddParagraph(CaptionHelper.GetScreenControlCaption(44446, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
                        ' The lookup happens after the caption paragraph is added but before
                        ' `AddSection`, so if it throws, the half-built section never reaches the
                        ' report.
                        Dim tsjType = DataLayer.TSJType.Get(measure.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxDividend.Fields.TsjTypeID))
                        If Not tsjType.Success Then Throw New Structures.CacheItemException(tsjType)
                        If Not tsjType.IsSingleRow Then Throw New Structures.CacheItemException(tsjType, True)
                        DirectCast(ci, NonBreakingTextSection).AddParagraph(tsjType.Data.Rows(0).Field(Of String)(DAL.Silos.TSJType.Fields.TsjTypeName), True)
                        _report.AddSection(ci)
                    End If

                    If measure.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxDividend.Fields.CountryID) IsNot Nothing Then
                        ci = New NonBreakingTextSection(_report.PageType)
                        DirectCast(ci, NonBreakingTextSection).AddParagraph(CaptionHelper.GetScreenControlCaption(44445, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
                        ' Same key-to-name pattern as the type field, here resolving the country
                        ' id to its `CountryName`.
                        Dim country = DataLayer.Country.Get(measure.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxDividend.Fields.CountryID))
                        If Not country.Success Then Throw New Structures.CacheItemException(country)
                        If Not country.IsSingleRow Then Throw New Structures.CacheItemException(country, True)
                        DirectCast(ci, NonBreakingTextSection).AddParagraph(country.Data.Rows(0).Field(Of String)(DAL.Silos.Country.Fields.CountryName), True)
                        _report.AddSection(ci)
                    End If

                    If measure.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxDividend.Fields.CurrencyID) IsNot Nothing Then
                        ci = New NonBreakingTextSection(_report.PageType)
                        DirectCast(ci, NonBreakingTextSection).AddParagraph(CaptionHelper.GetScreenControlCaption(37128, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
                        ' The currency is shown by its `CurrencyCode` rather than a full name.
                        Dim currency = DataLayer.Currency.Get(measure.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxDividend.Fields.CurrencyID))
                        If Not currency.Success Then Throw New Structures.CacheItemException(currency)
                        If Not currency.IsSingleRow Then Throw New Structures.CacheItemException(currency, True)
                        DirectCast(ci, NonBreakingTextSection).AddParagraph(currency.Data.Rows(0).Field(Of String)(DAL.Silos.Currency.Fields.CurrencyCode), True)
                        _report.AddSection(ci)
                    End If

                    ' Decimal fields are tested with `HasValue`, so a stored zero is still
                    ' printed. Only null suppresses the section.
                    If measure.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxDividend.Fields.DividendAmt).HasValue Then
                        ci = New NonBreakingTextSection(_report.PageType)
                        DirectCast(ci, NonBreakingTextSection).AddParagraph(CaptionHelper.GetScreenControlCaption(37129, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
                        ' The amount is converted to text with `CStr` and passed together with
                        ' `formatStr` and bold styling. Applying the format is left to
                        ' `AddParagraph`.
                        DirectCast(ci, NonBreakingTextSection).AddParagraph(CStr(measure.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxDividend.Fields.DividendAmt).Value), True, formatStr:="{0:###,0.00}", bBold:=True)
                        _report.AddSection(ci)
                    End If

                    If measure.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxDividend.Fields.TaxAmt).HasValue Then
                        ci = New NonBreakingTextSection(_report.PageType)
                        DirectCast(ci, NonBreakingTextSection).AddParagraph(CaptionHelper.GetScreenControlCaption(37131, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
                        DirectCast(ci, NonBreakingTextSection).AddParagraph(CStr(measure.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxDividend.Fields.TaxAmt).Value), True, formatStr:="{0:###,0.00}", bBold:=True)
                        _report.AddSection(ci)
                    End If

                    ' Like the other amounts, this value is printed only when present and uses the
                    ' same format string and bold styling.
                    If measure.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxDividend.Fields.PriorYearDividendAmtUSD).HasValue Then
                        ci = New NonBreakingTextSection(_report.PageType)
                        DirectCast(ci, NonBreakingTextSection).AddParagraph(CaptionHelper.GetScreenControlCaption(49840, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False)
                        DirectCast(ci, NonBreakingTextSection).AddParagraph(CStr(measure.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxDividend.Fields.PriorYearDividendAmtUSD).Value), True, formatStr:="{0:###,0.00}", bBold:=True)
                        _report.AddSection(ci)
                    End If

                    ' From here on, the exchange-rate text and US-dollar figures are drawn in
                    ' blue, matching the blue disclaimer written after them.
                    If measure.Data.Rows(0).Field(Of String)(DAL.Silos.TaxDividend.Fields.ExchangeRateText) IsNot Nothing Then
                        ci = New NonBreakingTextSection(_report.PageType)
                        DirectCast(ci, NonBreakingTextSection).AddParagraph(CaptionHelper.GetScreenControlCaption(47474, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False, bColor:=Color.Blue)
                        DirectCast(ci, NonBreakingTextSection).AddParagraph(measure.Data.Rows(0).Field(Of String)(DAL.Silos.TaxDividend.Fields.ExchangeRateText), True, bColor:=Color.Blue)
                        _report.AddSection(ci)
                    End If

                    ' The USD amounts combine the blue colour with the same bold number format
                    ' used by the original-currency amounts above.
                    If measure.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxDividend.Fields.UsdDividendAmt).HasValue Then
                        ci = New NonBreakingTextSection(_report.PageType)
                        DirectCast(ci, NonBreakingTextSection).AddParagraph(CaptionHelper.GetScreenControlCaption(47475, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False, bColor:=Color.Blue)
                        DirectCast(ci, NonBreakingTextSection).AddParagraph(CStr(measure.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxDividend.Fields.UsdDividendAmt).Value), True, bColor:=Color.Blue, formatStr:="{0:###,0.00}", bBold:=True)
                        _report.AddSection(ci)
                    End If

                    If measure.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxDividend.Fields.UsdTaxAmt).HasValue Then
                        ci = New NonBreakingTextSection(_report.PageType)
                        DirectCast(ci, NonBreakingTextSection).AddParagraph(CaptionHelper.GetScreenControlCaption(47476, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID, True), False, bColor:=Color.Blue)
                        DirectCast(ci, NonBreakingTextSection).AddParagraph(CStr(measure.Data.Rows(0).Field(Of Decimal?)(DAL.Silos.TaxDividend.Fields.UsdTaxAmt).Value), True, bColor:=Color.Blue, formatStr:="{0:###,0.00}", bBold:=True)
                        _report.AddSection(ci)
                    End If

                    ' The disclaimer and spacer are added for every dividend row that has an id,
                    ' even if none of its fields produced a section.
                    _report.AddTextSection("US$ conversions are made at the IRS standard exchange rate. Spot rates (e.g. for capital gains) will be reviewed as we process your tax return.", fontColor:=Color.Blue)
                    _report.AddVerticalSpacerSection(1)

                    ' `IsNotLast` checks the row's position in the raw list, not among the
                    ' rendered entries. If the final list row has a null id, the entry before it
                    ' still receives a trailing separator line.
                    If GeneralHelpers.IsNotLast(dr) Then _report.AddVerticalLineSection()

                End If
            Next

        End Sub

#End Region

    End Class

End Namespace
