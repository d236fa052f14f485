Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers
Imports Xunit

''' <summary>
''' The Client silo behind the Client details screen, against the loaded database.
''' </summary>
Public Class ClientSiloTests

    ''' <summary>
    ''' Creates the shared RENNONOR.DataLayer on first use and opens its connection, failing the
    ''' test if OpenConn returns False; later calls return the same service.
    ''' </summary>
    Private Shared Function DataLayer() As AppDBService
        If RENNONOR.DataLayer Is Nothing Then
            RENNONOR.DataLayer = New AppDBService()
            Assert.True(RENNONOR.DataLayer.OpenConn("127.0.0.1,5432", "telrarel", "telrarel", "telrarel"))
        End If
        Return RENNONOR.DataLayer
    End Function

    <Fact>
    Public Sub Delete_UnderRowSecurity_IsRefusedLikeSave()
        ' The random six-digit suffix (100000 to 999999) gives each run its own client code.
        Dim saved = DataLayer().Client.Save(1, Nothing, Nothing, "CD" & New Random().Next(100000, 999999), Nothing, "Dora", True, "Delete", Nothing, Nothing, Nothing, Nothing, Nothing, False, 1, Nothing, False, Nothing, Nothing, False)
        Assert.True(saved.Success, saved.ExtendedErrorMessage)
        Dim id As Integer? = CInt(saved.ReturnValue)

        ' Row security is on only for this Delete; Finally turns it off even if the assertion
        ' throws, so the Get and cleanup below run without it.
        RENNONOR.IsRowSecurity = True
        Try
            Assert.False(DataLayer().Client.Delete(id).Success)
        Finally
            RENNONOR.IsRowSecurity = False
        End Try
        ' The refused delete left exactly one row in place.
        Assert.Equal(1, DataLayer().Client.Get(id).Data.Rows.Count)

        ' With row security off, the same delete succeeds and removes the test client.
        Assert.True(DataLayer().Client.Delete(id).Success)
    End Sub

End Class
