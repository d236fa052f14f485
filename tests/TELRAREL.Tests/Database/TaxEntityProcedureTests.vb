Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers
Imports Xunit

''' <summary>
''' The tax-entity procedures (46_p7_tax_entities.sql) through the silos the section editors call:
''' a row in a currency other than US$ gets its US$ amount from the tax year's annual rate (US$ =
''' amount / rate), an employment saved under its employer lands in the tax return's list, a
''' currency with no rate for the year gives no US$ amount, and the US and non-US lists keep to
''' their own rows.
''' </summary>
Public Class TaxEntityProcedureTests

    Private Const EUR As Integer = 3
    Private Const AUD As Integer = 4

    Private Shared Function DataLayer() As AppDBService
        If RENNONOR.DataLayer Is Nothing Then
            RENNONOR.DataLayer = New AppDBService()
            Assert.True(RENNONOR.DataLayer.OpenConn("127.0.0.1,5432", "telrarel", "telrarel", "telrarel"))
        End If
        Return RENNONOR.DataLayer
    End Function

    ''' <summary>
    ''' A new client's tax return for a tax year of its own, so that the year's rates are the test's.
    ''' </summary>
    Private Shared Function NewTaxReturn(taxYear As Integer) As Integer
        Dim client = DataLayer().Client.Save(1, Nothing, Nothing, "TE" & taxYear, Nothing, "Tess", True, "Entity", Nothing, Nothing, Nothing, Nothing, Nothing, False, 1, Nothing, False, Nothing, Nothing, False)
        Assert.True(client.Success, client.ExtendedErrorMessage)
        Dim taxReturn = DataLayer().TaxReturn_Start.Save(Nothing, CInt(client.ReturnValue), taxYear, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 1)
        Assert.True(taxReturn.Success, taxReturn.ExtendedErrorMessage)
        Return CInt(taxReturn.ReturnValue)
    End Function

    Private Shared Function NewYear() As Integer
        Return 2100 + New Random().Next(0, 800)
    End Function

    <Fact>
    Public Sub Employment_InEuros_ListsItsUSDAmountAtTheYearsRate()
        Dim year = NewYear()
        Dim taxReturnID = NewTaxReturn(year)
        Assert.True(DataLayer().ExchangeRate.Save(year, EUR, 0.8D, Nothing, 0.9D, Nothing, Nothing).Success)

        Dim employer = DataLayer().TaxEmployer.Save(Nothing, taxReturnID, "Acme GmbH", 1, Nothing, Nothing, Nothing, 1, EUR, Nothing, Nothing)
        Assert.True(employer.Success, employer.ExtendedErrorMessage)
        Dim employment = DataLayer().TaxEmployment.Save(Nothing, CInt(employer.ReturnValue), Nothing, 1, Nothing, 1000D, 200D, 1, EUR)
        Assert.True(employment.Success, employment.ExtendedErrorMessage)

        Dim list = DataLayer().TaxEmployment_List.Get(CInt(employer.ReturnValue), taxReturnID)
        Assert.True(list.Success, list.ExtendedErrorMessage)
        Assert.Equal(Of Decimal?)(1250D, list.GetSingleValue(Of Decimal?)(Silos.TaxEmployment_List.Fields.USDINCOMEAMT))
        Assert.Equal(Of Decimal?)(250D, list.GetSingleValue(Of Decimal?)(Silos.TaxEmployment_List.Fields.USDTAXAMT))
        Assert.Equal($"US$1 = 0.8000 EUR ({year} annual average)", list.GetSingleValue(Of String)(Silos.TaxEmployment_List.Fields.EXCHANGERATETEXT))
    End Sub

    <Fact>
    Public Sub NonUSDividend_InACurrencyWithNoRateForTheYear_HasNoUSDAmount()
        Dim year = NewYear()
        Dim taxReturnID = NewTaxReturn(year)
        Assert.True(DataLayer().TaxDividend_NonUS.Save(Nothing, taxReturnID, "Bank of Oz", 1, Nothing, AUD, 500D, Nothing, 1).Success)

        Dim list = DataLayer().TaxDividend_NonUSList.Get(taxReturnID)
        Assert.True(list.Success, list.ExtendedErrorMessage)
        Assert.Null(list.GetSingleValue(Of Decimal?)(Silos.TaxDividend_NonUSList.Fields.USDDIVIDENDAMT))
        Assert.Equal($"No {year} annual average exchange rate for AUD", list.GetSingleValue(Of String)(Silos.TaxDividend_NonUSList.Fields.EXCHANGERATETEXT))
    End Sub

    <Fact>
    Public Sub Dividends_USAndNonUSListsKeepToTheirOwnRows()
        Dim taxReturnID = NewTaxReturn(NewYear())
        Dim us = DataLayer().TaxDividend_US.Save(Nothing, taxReturnID, "US Payer", 1, 100D, Nothing, 1)
        Dim nonUS = DataLayer().TaxDividend_NonUS.Save(Nothing, taxReturnID, "EU Payer", 1, Nothing, EUR, 100D, Nothing, 1)
        Assert.True(us.Success, us.ExtendedErrorMessage)
        Assert.True(nonUS.Success, nonUS.ExtendedErrorMessage)

        Dim usList = DataLayer().TaxDividend_USList.Get(taxReturnID)
        Dim nonUSList = DataLayer().TaxDividend_NonUSList.Get(taxReturnID)
        Assert.Equal(CInt(us.ReturnValue), usList.GetSingleValue(Of Integer?)(Silos.TaxDividend_USList.Fields.TAXDIVIDENDID))
        Assert.Equal(CInt(nonUS.ReturnValue), nonUSList.GetSingleValue(Of Integer?)(Silos.TaxDividend_NonUSList.Fields.TAXDIVIDENDID))
    End Sub

End Class
