Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers
Imports Xunit

''' <summary>
''' The Non-US self-employment sections through the silos their editors call: the expense editor
''' offers the self-employment expense types, and a business with a Car and Truck expense is the one
''' the vehicle section lists (its filter combo, and so its Add, stays empty otherwise).
''' </summary>
Public Class SweepBTests

    Private Shared Function DataLayer() As AppDBService
        If RENNONOR.DataLayer Is Nothing Then
            RENNONOR.DataLayer = New AppDBService()
            Assert.True(RENNONOR.DataLayer.OpenConn("127.0.0.1,5432", "telrarel", "telrarel", "telrarel"))
        End If
        Return RENNONOR.DataLayer
    End Function

    <Fact>
    Public Sub NonUSSelfEmployment_CarAndTruckExpenseOpensTheVehicleList()
        Dim client = DataLayer().Client.Save(1, Nothing, Nothing, "SB" & New Random().Next(1, 99999), Nothing, "Vera", True, "Vehicle", Nothing, Nothing, Nothing, Nothing, Nothing, False, 1, Nothing, False, Nothing, Nothing, False)
        Assert.True(client.Success, client.ExtendedErrorMessage)
        Dim taxReturn = DataLayer().TaxReturn_Start.Save(Nothing, CInt(client.ReturnValue), 2024, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 1)
        Assert.True(taxReturn.Success, taxReturn.ExtendedErrorMessage)
        Dim taxReturnID = CInt(taxReturn.ReturnValue)

        ' As the business editor saves (Taxpayer, EUR, income 30,000, expenses Yes).
        Dim business = DataLayer().TaxSelfEmployment_NonUS.Save(Nothing, taxReturnID, 1, "Overseas Ltd", Nothing, Nothing, Nothing, Nothing, 3, 30000D, 1, 2, Nothing, #2021-12-01#, Nothing, Nothing, Nothing, Nothing, Nothing)
        Assert.True(business.Success, business.ExtendedErrorMessage)
        Assert.Equal(0, DataLayer().TaxSelfEmployment_NonUSSimpleList.Get(taxReturnID, Nothing, False, True).Data.Rows.Count)

        ' The expense editor's type list, as it loads it; Car and Truck from it.
        Dim types = DataLayer().ExpenseType.Get(Nothing, Nothing, True, Nothing)
        Assert.True(types.Success, types.ExtendedErrorMessage)
        Dim carAndTruck = types.Data.AsEnumerable().Single(Function(r) r.Field(Of String)(Silos.ExpenseType.Fields.EXPENSETYPENAME) = "Car and Truck")
        Dim expense = DataLayer().TaxSelfEmploymentExpense_NonUS.Save(Nothing, taxReturnID, CInt(business.ReturnValue), carAndTruck.Field(Of Integer?)(Silos.ExpenseType.Fields.EXPENSETYPEID), Nothing, 3, 300D, Nothing)
        Assert.True(expense.Success, expense.ExtendedErrorMessage)

        Dim vehicleBusinesses = DataLayer().TaxSelfEmployment_NonUSSimpleList.Get(taxReturnID, Nothing, False, True)
        Assert.Equal(CInt(business.ReturnValue), vehicleBusinesses.GetSingleValue(Of Integer?)(Silos.TaxSelfEmployment_NonUSSimpleList.Fields.TAXSELFEMPLOYMENTID))
    End Sub

End Class
