Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers
Imports Xunit

''' <summary>
''' A silo written from its callers (Location, the lookup behind the Location list screen) read,
''' saved and deleted through RENNONOR.DataLayer against the loaded database, by way of the SqlClient
''' stand-in; and the security lookup every silo starts with.
''' </summary>
Public Class LocationSiloTests

    Private Shared Function DataLayer() As AppDBService
        If RENNONOR.DataLayer Is Nothing Then
            ' The silos reach their own service through RENNONOR while OpenConn loads DBProcData.
            RENNONOR.DataLayer = New AppDBService()
            Assert.True(RENNONOR.DataLayer.OpenConn("127.0.0.1,5432", "telrarel", "telrarel", "telrarel"))
        End If
        Return RENNONOR.DataLayer
    End Function

    <Fact>
    Public Sub Location_SaveGetDelete_RoundTrip()
        Dim name As String = "Silo test " & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim saved = DataLayer().Location.Save(25, Nothing, True, Nothing, name, 10, Nothing)
        Assert.True(saved.Success, saved.ExtendedErrorMessage)
        Dim id As Integer? = CInt(saved.ReturnValue)

        Dim read = DataLayer().Location.Get(False, id)
        Assert.True(read.Success, read.ExtendedErrorMessage)
        Assert.Equal(name, read.GetSingleValue(Of String)(Silos.Location.Fields.LOCATIONNAME))
        Assert.Equal(25, read.GetSingleValue(Of Integer?)(Silos.Location.Fields.DEFAULTLEAVEALLOWANCE))

        Assert.True(DataLayer().Location.Delete(id).Success)
        ' The delete expires the cached list, so the next read goes back to the database.
        Assert.Equal(0, DataLayer().Location.Get(False, id).Data.Rows.Count)
    End Sub

    <Fact>
    Public Sub Location_SaveWithoutName_IsValidationFromTheProcedure()
        Dim saved = DataLayer().Location.Save(Nothing, Nothing, True, Nothing, "", Nothing, Nothing)
        Assert.False(saved.Success)
        Assert.False(saved.IsNotValidation)
    End Sub

    <Fact>
    Public Sub DALSecurity_UnknownWebUID_FailsTheCall()
        Dim known = DataLayer().DBUser_DALSecurity.Get(1)
        Assert.True(known.Success, known.ExtendedErrorMessage)
        Assert.False(String.IsNullOrEmpty(known.GetSingleValue(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)))
        Assert.False(DataLayer().DBUser_DALSecurity.Get(-1).Success)
    End Sub

End Class
