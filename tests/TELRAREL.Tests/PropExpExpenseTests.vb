Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers
Imports Xunit

''' <summary>
''' A rental expense saved as the Rental Expense editor saves it: one of an "Other" expense type is
''' listed on the Rental Expenses grid by the description typed for it, not by the type's name.
''' </summary>
Public Class PropExpExpenseTests

    ' The first expense type with ISOTHER set in the seed lookups.
    Private Const OTHER_EXPENSETYPE As Integer = 5
    Private Const GBP As Integer = 2

    Private Shared Function DataLayer() As AppDBService
        If RENNONOR.DataLayer Is Nothing Then
            RENNONOR.DataLayer = New AppDBService()
            Assert.True(RENNONOR.DataLayer.OpenConn("127.0.0.1,5432", "telrarel", "telrarel", "telrarel"))
        End If
        Return RENNONOR.DataLayer
    End Function

    <Fact>
    Public Sub OtherExpense_IsListedByItsDescription()
        Dim client = DataLayer().Client.Save(1, Nothing, Nothing, "PX" & New Random().Next(0, 99999), Nothing, "Pia", True, "Prop", Nothing, Nothing, Nothing, Nothing, Nothing, False, 1, Nothing, False, Nothing, Nothing, False)
        Assert.True(client.Success, client.ExtendedErrorMessage)
        Dim taxReturn = DataLayer().TaxReturn_Start.Save(Nothing, CInt(client.ReturnValue), 2024, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 1)
        Assert.True(taxReturn.Success, taxReturn.ExtendedErrorMessage)
        Dim taxReturnID = CInt(taxReturn.ReturnValue)
        Dim prop = DataLayer().TaxProperty.Save(Nothing, taxReturnID, 1, Nothing, 200, 0, #5/15/2024#, GBP, Nothing, 250000D, 300000D, Nothing, Nothing, Nothing, 2, Nothing, Nothing, Nothing, 1, 1, 2, 1, 1)
        Assert.True(prop.Success, prop.ExtendedErrorMessage)

        Dim saved = DataLayer().TaxPropertyExpense.Save(Nothing, CInt(prop.ReturnValue), OTHER_EXPENSETYPE, "Gardening", GBP, 800D, 1)
        Assert.True(saved.Success, saved.ExtendedErrorMessage)

        Dim listed = DataLayer().TaxPropertyExpense_List.Get(CInt(prop.ReturnValue), taxReturnID)
        Assert.Equal("Gardening", listed.Data.Rows(0).Field(Of String)(Silos.TaxPropertyExpense_List.Fields.COMPOSITEEXPENSETEXT))
    End Sub
End Class
