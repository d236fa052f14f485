' Recalculates the pricing fields of a client price editor whenever one of the inputs that drive
' them changes. Each handler runs a fixed chain of private Calc steps that read and write the
' field set held in the shared configuration, so later steps use values that earlier steps just
' wrote. Every step returns an ICustomMethodResult, and a chain stops at the first unsuccessful
' result and returns it unchanged. The chain follows the dependencies: complexity feeds the
' previous-year and standard prices, those feed the client price, the client price feeds the
' percentage, and quantity plus tax years feed the full prices.
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Controls.ComboBoxes

Namespace ClientPrice.Editor

    ''' <summary>
    ''' Handler set for one editor; all calculation state lives in the configuration's fields, not
    ''' in this class.
    ''' </summary>
    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

        ''' <summary>
        ''' Source of every form field and context value (client, calendar year, currency) that the
        ''' calculations read and overwrite.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' A new complexity changes both price lookups, so every value from the previous-year price
        ''' onward is recomputed; quantity and the From year are not touched because they do not
        ''' depend on complexity.
        ''' </summary>
        Friend Function ProjectComplexityIDComboBox_SelectedValueChanged(sender As ComboBox, e As Object) As ICustomMethodResult
            Dim result As ICustomMethodResult = CalcPrevYearClientPrice()
            If Not result.Success Then Return result

            result = CalcStandardPrice()
            If Not result.Success Then Return result

            result = CalcClientPrice()
            If Not result.Success Then Return result

            result = CalcClientPricePercent()
            If Not result.Success Then Return result

            result = CalcFullPrice(sender, e)
            If Not result.Success Then Return result

            Return New Structures.CustomMethodSuccess()
        End Function

        ''' <summary>
        ''' Runs after the user edits the client price by hand, so only values derived from it are
        ''' refreshed; calling CalcClientPrice here would overwrite the user's entry.
        ''' </summary>
        Friend Function ClientPriceTextBox_Validated(sender As Object, e As EventArgs) As ICustomMethodResult
            Dim result As ICustomMethodResult = CalcClientPricePercent()
            If Not result.Success Then Return result

            result = CalcFullPrice(sender, e)
            If Not result.Success Then Return result

            Return New Structures.CustomMethodSuccess()
        End Function

        ''' <summary>
        ''' Both tax-year selectors share this body: the range is checked first so the full price is
        ''' never computed with a To year at or before the From year.
        ''' </summary>
        Friend Function TaxYearFromComboBox_SelectedValueChanged(sender As ComboBox, e As Object) As ICustomMethodResult
            Dim result As ICustomMethodResult = CalcTaxYear()
            If Not result.Success Then Return result

            result = CalcFullPrice(sender, e)
            If Not result.Success Then Return result

            Return New Structures.CustomMethodSuccess()
        End Function

        Friend Function TaxYearToComboBox_SelectedValueChanged(sender As ComboBox, e As Object) As ICustomMethodResult
            Dim result As ICustomMethodResult = CalcTaxYear()
            If Not result.Success Then Return result

            result = CalcFullPrice(sender, e)
            If Not result.Success Then Return result

            Return New Structures.CustomMethodSuccess()
        End Function

        ''' <summary>
        ''' Full recomputation in dependency order for filling the editor from scratch.
        ''' CalcTaxYearFrom runs before CalcTaxYear so the range check sees the defaulted From year,
        ''' and CalcQty runs before CalcFullPrice, which needs the quantity.
        ''' </summary>
        Friend Function CalcAll(sender As Object, e As EventArgs) As ICustomMethodResult
            Dim result As ICustomMethodResult = CalcProjectComplexityID()
            If Not result.Success Then Return result

            result = CalcPrevYearClientPrice()
            If Not result.Success Then Return result

            result = CalcStandardPrice()
            If Not result.Success Then Return result

            result = CalcClientPrice()
            If Not result.Success Then Return result

            result = CalcClientPricePercent()
            If Not result.Success Then Return result

            result = CalcTaxYearFrom()
            If Not result.Success Then Return result

            result = CalcTaxYear()
            If Not result.Success Then Return result

            result = CalcQty()
            If Not result.Success Then Return result

            result = CalcFullPrice(sender, e)
            If Not result.Success Then Return result

            Return New Structures.CustomMethodSuccess()
        End Function

        ''' <summary>
        ''' Proposes a complexity from the client's projects of the same type in the previous
        ''' calendar year by taking the highest complexity ID among them; with no such projects, or
        ''' with either selector empty, the selection is cleared.
        ''' </summary>
        Private Function CalcProjectComplexityID() As ICustomMethodResult
            With _cfg.Fields
                If .EngagementLetterIDComboBox.SelectedValue IsNot Nothing _
                        AndAlso .ProjectTypeIDComboBox.SelectedValue IsNot Nothing Then

                    Dim result As DAL.Framework.CacheItem =
                        RENNONOR.DataLayer.Project_List.Get(
                            Nothing, .ClientID, .CalendarYear - 1, Nothing, Nothing, .ProjectTypeIDComboBox.SelectedValue)

                    If Not result.Success Then Return New Structures.CustomMethodError(result)

                    If Not result.IsEmpty Then
                        .ProjectComplexityIDComboBox.SelectedValue =
                            GeneralHelpers.Max(Of Integer)(result.Data, DAL.Silos.Project_List.Fields.PROJECTCOMPLEXITYID)
                    Else
                        .ProjectComplexityIDComboBox.SelectedValue = Nothing
                    End If
                Else
                    .ProjectComplexityIDComboBox.SelectedValue = Nothing
                End If
            End With

            Return New Structures.CustomMethodSuccess()
        End Function

        Private Function CalcPrevYearClientPrice() As ICustomMethodResult
            With _cfg.Fields
                ' Previous-year values are cleared first so that a failed, empty or skipped lookup
                ' cannot leave values from an earlier selection for CalcClientPrice to reuse.
                .PrevYearClientPriceTextTextBox.Value = Nothing
                .PrevYearClientFullPriceTextTextBox.Value = Nothing
                .PrevYearClientPrice = Nothing
                .PrevYearCurrencyID = Nothing

                If .EngagementLetterIDComboBox.SelectedValue IsNot Nothing _
                        AndAlso .ProjectTypeIDComboBox.SelectedValue IsNot Nothing _
                        AndAlso .ProjectComplexityIDComboBox.SelectedValue IsNot Nothing Then
                    Dim result As DAL.Framework.CacheItem =
                        RENNONOR.DataLayer.ClientPrice_PrevYear.Get(
                            .ProjectComplexityIDComboBox.SelectedValue,
                            .ProjectTypeIDComboBox.SelectedValue,
                            .EngagementLetterIDComboBox.SelectedValue)

                    If Not result.Success Then Return New Structures.CustomMethodError(result)

                    ' An empty result is not an error and the fields just stay cleared; more than
                    ' one row is reported as a single-row error.
                    If Not result.IsEmpty Then
                        If Not result.IsSingleRow Then
                            Return New Structures.CustomMethodSingleRowDataError(result)
                        End If

                        .PrevYearClientPriceTextTextBox.Value =
                            result.Data.Rows(0).Field(Of String)(DAL.Silos.ClientPrice_PrevYear.Fields.CLIENTPRICETEXT)

                        .PrevYearClientFullPriceTextTextBox.Value =
                            result.Data.Rows(0).Field(Of String)(DAL.Silos.ClientPrice_PrevYear.Fields.CLIENTFULLPRICETEXT)

                        ' The numeric price and its currency are stored alongside the display text
                        ' because CalcClientPrice reuses the price only when the currencies match.
                        .PrevYearClientPrice =
                            result.Data.Rows(0).Field(
                                Of Decimal)(DAL.Silos.ClientPrice_PrevYear.Fields.CLIENTPRICE)

                        .PrevYearCurrencyID =
                            result.Data.Rows(0).Field(
                                Of Integer)(DAL.Silos.ClientPrice_PrevYear.Fields.CURRENCYID)
                    End If
                End If
            End With

            Return New Structures.CustomMethodSuccess()
        End Function

        ''' <summary>
        ''' Looks up the standard price for the current calendar year, currency, complexity and
        ''' project type; clearing it first means a missing price leaves the field empty rather than
        ''' stale.
        ''' </summary>
        Private Function CalcStandardPrice() As ICustomMethodResult
            With _cfg.Fields
                .StandardPriceTextBox.Value = Nothing

                If .EngagementLetterIDComboBox.SelectedValue IsNot Nothing _
                        AndAlso .ProjectTypeIDComboBox.SelectedValue IsNot Nothing _
                        AndAlso .ProjectComplexityIDComboBox.SelectedValue IsNot Nothing _
                        AndAlso .CurrencyID IsNot Nothing Then

                    Dim result As DAL.Framework.CacheItem =
                        RENNONOR.DataLayer.ProjectPrice.Get(
                            .CalendarYear,
                            .CurrencyID,
                            .ProjectComplexityIDComboBox.SelectedValue,
                            .ProjectTypeIDComboBox.SelectedValue,
                            True)

                    If Not result.Success Then Return New Structures.CustomMethodError(result)

                    If Not result.IsEmpty Then
                        If Not result.IsSingleRow Then
                            Return New Structures.CustomMethodSingleRowDataError(result)
                        End If

                        .StandardPriceTextBox.Value =
                            result.Data.Rows(0).Field(
                                Of Decimal)(DAL.Silos.ProjectPrice.Fields.STANDARDPRICE)
                    End If
                End If
            End With

            Return New Structures.CustomMethodSuccess()
        End Function

        ''' <summary>
        ''' Seeds the client price with last year's price when one exists in the same currency, and
        ''' otherwise with the standard price, which may itself be empty. Any earlier value in the
        ''' box is replaced, including one the user typed.
        ''' </summary>
        Private Function CalcClientPrice() As ICustomMethodResult
            With _cfg.Fields
                If .EngagementLetterIDComboBox.SelectedValue IsNot Nothing _
                        AndAlso .ProjectTypeIDComboBox.SelectedValue IsNot Nothing _
                        AndAlso .ProjectComplexityIDComboBox.SelectedValue IsNot Nothing _
                        AndAlso .CurrencyID IsNot Nothing Then

                    ' A previous-year price in another currency is not converted; the standard
                    ' price is used instead.
                    If .PrevYearClientPrice IsNot Nothing _
                            AndAlso .CurrencyID = .PrevYearCurrencyID Then

                        .ClientPriceTextBox.Value = .PrevYearClientPrice
                    Else
                        .ClientPriceTextBox.Value = .StandardPriceTextBox.Value
                    End If
                Else
                    .ClientPriceTextBox.Value = Nothing
                End If
            End With

            Return New Structures.CustomMethodSuccess()
        End Function

        ''' <summary>
        ''' Expresses the client price as a discount from the standard price: standard 200 and
        ''' client 150 give (200 - 150) / 200 = 0.25, and a client price above standard gives a
        ''' negative value.
        ''' </summary>
        Private Function CalcClientPricePercent() As ICustomMethodResult
            With _cfg.Fields
                If .ClientPriceTextBox.Value IsNot Nothing _
                        AndAlso .StandardPriceTextBox.Value IsNot Nothing Then

                    .ClientPricePercentTextBox.Value =
                        (.StandardPriceTextBox.Value - .ClientPriceTextBox.Value) / .StandardPriceTextBox.Value
                Else
                    .ClientPricePercentTextBox.Value = Nothing
                End If
            End With

            Return New Structures.CustomMethodSuccess()
        End Function

        ''' <summary>
        ''' Defaults the starting tax year to the year before the calendar year once an engagement
        ''' letter is chosen; without one the current selection is kept.
        ''' </summary>
        Private Function CalcTaxYearFrom() As ICustomMethodResult
            With _cfg.Fields
                If .EngagementLetterIDComboBox.SelectedValue IsNot Nothing Then
                    .TaxYearFromComboBox.SelectedValue = .CalendarYear - 1
                End If
            End With

            Return New Structures.CustomMethodSuccess()
        End Function

        ''' <summary>
        ''' Only a range with To strictly after From is kept; equal years or a reversed range clear
        ''' To, and CalcFullPrice then counts a single year.
        ''' </summary>
        Private Function CalcTaxYear() As ICustomMethodResult
            With _cfg.Fields
                If .TaxYearToComboBox.SelectedValue IsNot Nothing _
                        AndAlso .TaxYearFromComboBox.SelectedValue IsNot Nothing _
                        AndAlso .TaxYearToComboBox.SelectedValue <= .TaxYearFromComboBox.SelectedValue Then

                    .TaxYearToComboBox.SelectedValue = Nothing
                End If
            End With

            Return New Structures.CustomMethodSuccess()
        End Function

        ''' <summary>
        ''' Proposes a form quantity as the largest quantity among the client's previous-year
        ''' projects of the same type, using the same query as CalcProjectComplexityID; with no
        ''' match the quantity stays cleared.
        ''' </summary>
        Private Function CalcQty() As ICustomMethodResult
            With _cfg.Fields
                .FormQtyTextBox.Value = Nothing

                If .EngagementLetterIDComboBox.SelectedValue IsNot Nothing _
                        AndAlso .ProjectTypeIDComboBox.SelectedValue IsNot Nothing Then
                    Dim result As DAL.Framework.CacheItem =
                        RENNONOR.DataLayer.Project_List.Get(
                            Nothing, .ClientID, .CalendarYear - 1, Nothing, Nothing, .ProjectTypeIDComboBox.SelectedValue)

                    If Not result.Success Then Return New Structures.CustomMethodError(result)

                    If Not result.IsEmpty Then
                        .FormQtyTextBox.Value = GeneralHelpers.Max(Of Integer)(result.Data, DAL.Silos.Project_List.Fields.FORMQTY)
                    End If
                End If
            End With

            Return New Structures.CustomMethodSuccess()
        End Function

        ''' <summary>
        ''' Reads only the shared fields and ignores its arguments, so it can be called from any
        ''' handler or wired directly to a control.
        ''' </summary>
        Friend Function CalcFullPrice(sender As Object, e As EventArgs) As ICustomMethodResult
            With _cfg.Fields
                If .FormQtyTextBox.Value IsNot Nothing _
                        AndAlso .CurrencyID IsNot Nothing _
                        AndAlso .TaxYearFromComboBox.SelectedValue IsNot Nothing Then

                    ' Number of tax years to bill: one when To is empty, otherwise the inclusive
                    ' range, so a To year two after From gives 3.
                    Dim taxYearDiff As Integer =
                            If(.TaxYearToComboBox.SelectedValue Is Nothing, 1,
                               .TaxYearToComboBox.SelectedValue - .TaxYearFromComboBox.SelectedValue + 1)

                    ' The full price is unit price times quantity times years, prefixed by the
                    ' currency code and a space; price 100, quantity 2 and 3 years give the code
                    ' followed by " 600".
                    If .ClientPriceTextBox.Value IsNot Nothing Then
                        .ClientFullPriceTextTextBox.Value =
                            .CurrencyCodeTextBox.Value & " " &
                            (.ClientPriceTextBox.Value * .FormQtyTextBox.Value * taxYearDiff)
                    Else
                        .ClientFullPriceTextTextBox.Value = Nothing
                    End If

                    ' The standard full price is built the same way, so the two totals can be
                    ' compared directly.
                    If .StandardPriceTextBox.Value IsNot Nothing Then
                        .StandardFullPriceTextTextBox.Value =
                            .CurrencyCodeTextBox.Value & " " &
                            (.StandardPriceTextBox.Value * .FormQtyTextBox.Value * taxYearDiff)
                    Else
                        .StandardFullPriceTextTextBox.Value = Nothing
                    End If
                    ' Returning here means the clearing below runs only when quantity, currency or
                    ' the From year is missing.
                    Return New Structures.CustomMethodSuccess()
                End If

                .ClientFullPriceTextTextBox.Value = Nothing
                .StandardFullPriceTextTextBox.Value = Nothing
            End With

            Return New Structures.CustomMethodSuccess()
        End Function

    End Class

End Namespace
