Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports Xunit

''' <summary>
''' How CacheItem.Finalise and ProcResult.Finalise classify a failure: the SqlExceptions come from
''' real calls through the SqlClient stand-in to the loaded database.
''' </summary>
Public Class ErrorClassificationTests

    ''' <summary>
    ''' Runs a command that is expected to fail and returns its SqlException, so Finalise gets real
    ''' errors. Assert.Throws fails the test if nothing is thrown.
    ''' </summary>
    Private Shared Function Fail(commandText As String, type As CommandType, timeout As Integer, ParamArray params As SqlParameter()) As SqlException
        Using conn As New SqlConnection(SqlClientTests.ConnectionString)
            conn.Open()
            Dim cmd As New SqlCommand With {.Connection = conn, .CommandType = type, .CommandText = commandText, .CommandTimeout = timeout}
            cmd.Parameters.AddRange(params)
            Return Assert.Throws(Of SqlException)(Sub() cmd.ExecuteNonQuery())
        End Using
    End Function

    ''' <summary>
    ''' A new DBUser (DBNull ID) named "admin", which the procedure refuses with the starred
    ''' duplicate message that the tests check.
    ''' </summary>
    Private Shared Function DuplicateUser() As SqlException
        Return Fail("usp_Permissions_SaveDBUser", CommandType.StoredProcedure, 30,
                    New SqlParameter With {.ParameterName = "@DBUserID", .SqlDbType = SqlDbType.Int, .Direction = ParameterDirection.InputOutput, .Value = DBNull.Value},
                    New SqlParameter With {.ParameterName = "@UserName", .SqlDbType = SqlDbType.VarChar, .Value = "admin"},
                    New SqlParameter With {.ParameterName = "@UserRoleID", .SqlDbType = SqlDbType.Int, .Value = 1})
    End Function

    <Fact>
    Public Sub ProcResult_StarredError50000_IsValidationShownAsItIs()
        Dim result As New ProcResult With {.ProcName = "usp_Permissions_SaveDBUser", .RootName = "DBUser"}
        ' The exception goes in the fifth position; here the user name and start ticks are passed
        ' too.
        result.Finalise("tester", Date.Now.Ticks, , , DuplicateUser())
        Assert.False(result.Success)
        ' A message starting with "*" counts as validation and reaches the user unchanged.
        Assert.False(result.IsNotValidation)
        Assert.Equal("* The username 'admin' is already in use", result.UserErrorMessage())
    End Sub

    <Fact>
    Public Sub ProcResult_MissingProcedure_IsAnErrorNamingTheProcedure()
        Dim result As New ProcResult With {.ProcName = "usp_SaveNoSuchThing", .RootName = "NoSuchThing"}
        result.Finalise(, , , , Fail("usp_SaveNoSuchThing", CommandType.StoredProcedure, 30))
        Assert.True(result.IsNotValidation)
        Assert.True(result.IsProcedureNotFound)
        Assert.Contains("Stored procedure 'usp_SaveNoSuchThing' could not be found", result.UserErrorMessage())
    End Sub

    <Fact>
    Public Sub ProcResult_RowSecurityFlag_IsAccessDeniedError()
        Dim result As New ProcResult With {.ProcName = "usp_SaveAddress", .RootName = "Address", .ProcType = TELRAREL.Common.DAL.Constants.Enums.ProcType.SAVE}
        ' No exception here, only True in the sixth position. The message names the call as
        ' RootName.ProcType, e.g. 'Address.Save'.
        result.Finalise(, , , , , True)
        Assert.False(result.Success)
        Assert.True(result.IsNotValidation)
        Assert.Contains("Missing WebUID: Access Denied", result.ExtendedErrorMessage)
        Assert.Contains("'Address.Save'", result.ExtendedErrorMessage)
    End Sub

    <Fact>
    Public Sub ProcResult_DALMessage_IsValidation()
        Dim result As New ProcResult With {.ProcName = "usp_SaveAddress", .RootName = "Address"}
        ' A message passed in the third position is classed as validation, not as a row-version
        ' conflict.
        result.Finalise("tester", , "The current user does not have row security permission to edit this data")
        Assert.False(result.IsNotValidation)
        Assert.False(result.HasRowVersionValidation)
    End Sub

    <Fact>
    Public Sub CacheItem_Timeout_IsReportedAsTimedOut()
        Dim item As New CacheItem With {.ProcName = "usp_GetSlow", .RootName = "Slow"}
        ' pg_sleep(3) with a one-second CommandTimeout makes the command time out; pg_sleep is a
        ' PostgreSQL function.
        item.Finalise(, Date.Now.Ticks, , , Fail("SELECT pg_sleep(3)", CommandType.Text, 1))
        Assert.False(item.Success)
        Assert.Contains("'usp_GetSlow' timed out", item.UserErrorMessage())
        Assert.Contains("SQL Timeout", item.ExtendedErrorMessage)
    End Sub

    <Fact>
    Public Sub CacheItem_StarredError50000_IsSqlValidation()
        Dim item As New CacheItem With {.ProcName = "usp_Permissions_SaveDBUser", .RootName = "DBUser"}
        item.Finalise(, , , , DuplicateUser())
        Assert.Contains("SQL Validation: * The username 'admin' is already in use", item.ExtendedErrorMessage)
        ' The failed load leaves the CacheItem empty.
        Assert.True(item.IsEmpty)
    End Sub

    <Fact>
    Public Sub CacheItem_MissingProcedure_IsProcedureNotFound()
        Dim item As New CacheItem With {.ProcName = "usp_GetNoSuchThing", .RootName = "NoSuchThing"}
        item.Finalise(, , , , Fail("usp_GetNoSuchThing", CommandType.StoredProcedure, 30))
        Assert.True(item.IsProcedureNotFound)
        Assert.Contains("could not be found", item.UserErrorMessage())
    End Sub

    <Fact>
    Public Sub CacheItem_MissingWebUID_FailsWithAccessDenied()
        ' The item starts with an empty DataTable, yet True in the sixth position still makes it
        ' fail.
        Dim item As New CacheItem(New DataTable) With {.ProcName = "usp_GetAddress", .RootName = "Address"}
        item.Finalise(, , , , , True)
        Assert.False(item.Success)
        Assert.Contains("Missing WebUID: Access Denied", item.ExtendedErrorMessage)
    End Sub

End Class
