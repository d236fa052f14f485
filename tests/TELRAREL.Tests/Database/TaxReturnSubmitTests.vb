Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers
Imports Xunit

''' <summary>
''' Submitting a tax return (the details screen's Submit, usp_ProcessTaxReturn_Confirm) moves it to
''' review, where its Main Details and Ready To Send To CCH are offered, and queues the notification
''' mail to its office under a mail server the Tax Return Notification job can send with.
''' </summary>
Public Class TaxReturnSubmitTests

    Private Shared Function DataLayer() As AppDBService
        If RENNONOR.DataLayer Is Nothing Then
            RENNONOR.DataLayer = New AppDBService()
            Assert.True(RENNONOR.DataLayer.OpenConn("127.0.0.1,5432", "telrarel", "telrarel", "telrarel"))
        End If
        Return RENNONOR.DataLayer
    End Function

    <Fact>
    Public Sub Submit_MovesTheReturnToReview_AndQueuesItsOfficeNotification()
        Dim ref = "TS" & New Random().Next(100000, 999999)
        Dim client = DataLayer().Client.Save(1, Nothing, Nothing, ref, Nothing, "Sam", True, "Submit", Nothing, Nothing, Nothing, Nothing, Nothing, False, 1, Nothing, False, Nothing, Nothing, False)
        Assert.True(client.Success, client.ExtendedErrorMessage)
        Dim start = DataLayer().TaxReturn_Start.Save(Nothing, CInt(client.ReturnValue), 2024, Nothing, Nothing, Nothing, Nothing, Nothing, 2, 1)
        Assert.True(start.Success, start.ExtendedErrorMessage)
        Dim taxReturnID = CInt(start.ReturnValue)

        Dim submit = DataLayer().TaxReturn_Confirm.Execute(taxReturnID, False, Nothing, Nothing)
        Assert.True(submit.Success, submit.ExtendedErrorMessage)

        Dim taxReturn = DataLayer().TaxReturn.Get(taxReturnID)
        Assert.True(taxReturn.Success, taxReturn.ExtendedErrorMessage)
        Assert.False(taxReturn.GetSingleValue(Of Boolean)(Silos.TaxReturn.Fields.TAXRETURNSTATUSID_ISOPEN))
        Assert.True(taxReturn.GetSingleValue(Of Boolean)(Silos.TaxReturn.Fields.TAXRETURNSTATUSID_ISFFELIGIBILITYREVIEW))

        Dim notifications = DataLayer().TaxReturn_IsConfirmNotification.Get()
        Assert.True(notifications.Success, notifications.ExtendedErrorMessage)
        Dim row = notifications.Data.AsEnumerable().Single(Function(r As DataRow) r.Field(Of Integer)(Silos.TaxReturn_IsConfirmNotification.Fields.TAXRETURNID) = taxReturnID)
        Assert.NotNull(row.Field(Of Integer?)(Silos.TaxReturn_IsConfirmNotification.Fields.COMPOSITEEMAILREMOTESERVERID))
        Assert.Equal("FF Eligibility Review", row.Field(Of String)(Silos.TaxReturn_IsConfirmNotification.Fields.TAXRETURNSTATUSNAME))
    End Sub

End Class
