Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers
Imports Xunit

''' <summary>
''' The tax return's top data (usp_GetTopData_TaxReturn), the row the CCH tax return export fills
''' its template from: its US$ expense figures total the expenses the Expenses and Foreign Housing
''' editors save, each at the tax year's rate, a type's US and Non US rows together.
''' </summary>
Public Class TopDataProcedureTests

    Private Const USD As Integer = 1
    Private Const EUR As Integer = 3

    Private Shared Function DataLayer() As AppDBService
        If RENNONOR.DataLayer Is Nothing Then
            RENNONOR.DataLayer = New AppDBService()
            Assert.True(RENNONOR.DataLayer.OpenConn("127.0.0.1,5432", "telrarel", "telrarel", "telrarel"))
        End If
        Return RENNONOR.DataLayer
    End Function

    <Fact>
    Public Sub Expenses_InUSDollarsAndEuros_TotalInUSDollarsByType()
        Dim year = 2100 + New Random().Next(0, 800)
        Dim client = DataLayer().Client.Save(1, Nothing, Nothing, "TD" & year, Nothing, "Tom", True, "Data", Nothing, Nothing, Nothing, Nothing, Nothing, False, 1, Nothing, False, Nothing, Nothing, False)
        Assert.True(client.Success, client.ExtendedErrorMessage)
        Dim taxReturn = DataLayer().TaxReturn_Start.Save(Nothing, CInt(client.ReturnValue), year, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 1)
        Assert.True(taxReturn.Success, taxReturn.ExtendedErrorMessage)
        Dim taxReturnID = CInt(taxReturn.ReturnValue)
        Assert.True(DataLayer().ExchangeRate.Save(year, EUR, 0.8D, Nothing, 0.9D, Nothing, Nothing).Success)

        ' medical: US (category 1, type 1) in US$ and Non US (2, 6) in euros; rent: FEIE (3, 11)
        Assert.True(DataLayer().TaxExpense.Save(Nothing, taxReturnID, 1, 1, Nothing, USD, 250D).Success)
        Assert.True(DataLayer().TaxExpense.Save(Nothing, taxReturnID, 2, 6, Nothing, EUR, 400D).Success)
        Assert.True(DataLayer().TaxExpense.Save(Nothing, taxReturnID, 3, 11, Nothing, EUR, 1000D).Success)

        Dim topData = DataLayer().TopData_TaxReturn.Get(taxReturnID)
        Assert.True(topData.Success, topData.ExtendedErrorMessage)
        Assert.Equal(Of Decimal?)(750D, topData.GetSingleValue(Of Decimal?)(Silos.TopData_TaxReturn.Fields.USORNONUS_MEDICAL_USDAMT))
        Assert.Equal(Of Decimal?)(1250D, topData.GetSingleValue(Of Decimal?)(Silos.TopData_TaxReturn.Fields.FEIE_USDAMT))
        Assert.Null(topData.GetSingleValue(Of Decimal?)(Silos.TopData_TaxReturn.Fields.USORNONUS_USMORTGAGEINTEREST_USDAMT))
    End Sub

End Class
