Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers
Imports Xunit

''' <summary>
''' A section editor's list rows through the silos the Gift section and its editors call: a gift
''' from a person lands in the from-person list and not in the gifts made, and the section's Get
''' tells it has one (the section shows its grid only then).
''' </summary>
Public Class TaxSectionTests

    Private Shared Function DataLayer() As AppDBService
        If RENNONOR.DataLayer Is Nothing Then
            RENNONOR.DataLayer = New AppDBService()
            Assert.True(RENNONOR.DataLayer.OpenConn("127.0.0.1,5432", "telrarel", "telrarel", "telrarel"))
        End If
        Return RENNONOR.DataLayer
    End Function

    <Fact>
    Public Sub GiftFromPerson_LandsInItsOwnListAndTheSectionHasIt()
        Dim client = DataLayer().Client.Save(1, Nothing, Nothing, "TS" & New Random().Next(1, 99999), Nothing, "Gina", True, "Gift", Nothing, Nothing, Nothing, Nothing, Nothing, False, 1, Nothing, False, Nothing, Nothing, False)
        Assert.True(client.Success, client.ExtendedErrorMessage)
        Dim taxReturn = DataLayer().TaxReturn_Start.Save(Nothing, CInt(client.ReturnValue), 2024, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 1)
        Assert.True(taxReturn.Success, taxReturn.ExtendedErrorMessage)
        Dim taxReturnID = CInt(taxReturn.ReturnValue)

        Dim gift = DataLayer().TaxGift_FromPerson.Save(Nothing, taxReturnID, 1, 2, 200D, Nothing, "Cash", "Uncle Bob", 8, Nothing, Nothing)
        Assert.True(gift.Success, gift.ExtendedErrorMessage)

        Dim fromPerson = DataLayer().TaxGift_FromPersonList.Get(taxReturnID)
        Assert.True(fromPerson.Success, fromPerson.ExtendedErrorMessage)
        Assert.Equal(CInt(gift.ReturnValue), fromPerson.GetSingleValue(Of Integer?)(Silos.TaxGift_FromPersonList.Fields.TAXGIFTID))
        Assert.Equal(0, DataLayer().TaxGift_ToPersonList.Get(taxReturnID).Data.Rows.Count)

        Dim section = DataLayer().TaxReturn_Gift.Get(taxReturnID)
        Assert.True(section.GetSingleValue(Of Boolean)(Silos.TaxReturn_Gift.Fields.HASTAXGIFT_FROMPERSON))
        Assert.False(section.GetSingleValue(Of Boolean)(Silos.TaxReturn_Gift.Fields.HASTAXGIFT_TOPERSON))
    End Sub

End Class
