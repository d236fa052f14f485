Imports Microsoft.Data.SqlClient
Imports Xunit

''' <summary>
''' Stored-procedure calls as the data layer makes them, against the loaded database
''' (002_TELRARELCommon/sql/load.sh) on 127.0.0.1:5432.
''' </summary>
Public Class SqlClientTests
    ''' <summary>
    ''' Uses the same server and credentials as the OpenConn calls elsewhere. ReportProcedureTests
    ''' also uses it to seed its scenario.
    ''' </summary>
    Friend Const ConnectionString As String = "Data Source=127.0.0.1,5432;Initial Catalog=telrarel;User ID=telrarel;Password=telrarel"

    ''' <summary>
    ''' Builds a stored-procedure command on the given open connection. The parameters are added in
    ''' the order passed.
    ''' </summary>
    Private Shared Function Proc(conn As SqlConnection, name As String, ParamArray params As SqlParameter()) As SqlCommand
        Dim cmd As New SqlCommand With {.Connection = conn, .CommandType = CommandType.StoredProcedure, .CommandText = name}
        cmd.Parameters.AddRange(params)
        Return cmd
    End Function

    ''' <summary>
    ''' Nothing becomes DBNull.Value because a parameter whose Value is Nothing is not sent at all.
    ''' DBNull sends an SQL NULL.
    ''' </summary>
    Private Shared Function Param(name As String, type As SqlDbType, value As Object, Optional direction As ParameterDirection = ParameterDirection.Input) As SqlParameter
        Return New SqlParameter With {.ParameterName = name, .SqlDbType = type, .Direction = direction, .Value = If(value, DBNull.Value)}
    End Function

    <Fact>
    Public Sub Get_FillsTypedColumns()
        Using conn As New SqlConnection(ConnectionString)
            conn.Open()
            Dim tbl As New DataTable
            ' A NULL ConfigID is passed explicitly, and exactly one config row is expected back.
            Using adapter As New SqlDataAdapter With {.SelectCommand = Proc(conn, "usp_System_GetConfig", Param("@ConfigID", SqlDbType.Int, Nothing))}
                adapter.Fill(tbl)
            End Using
            Assert.Equal(1, tbl.Rows.Count)
            ' The names are looked up case-insensitively by DataTable, so the mixed casing here
            ' still matches.
            Assert.False(tbl.Rows(0).Field(Of Boolean)("IsLiveDatabase"))
            Assert.Equal(8, tbl.Rows(0).Field(Of Integer?)("PASSWORDMINLENGTH"))
        End Using
    End Sub

    <Fact>
    Public Sub Save_ReturnsNewKeyThroughInputOutput()
        Using conn As New SqlConnection(ConnectionString)
            conn.Open()
            ' @AddressID is InputOutput. Sending NULL asks for an insert, and the procedure writes
            ' the new key back into the same parameter.
            Dim cmd = Proc(conn, "usp_SaveAddress",
                           Param("@AddressID", SqlDbType.Int, Nothing, ParameterDirection.InputOutput),
                           Param("@Town", SqlDbType.VarChar, "Springfield"),
                           Param("@WebUID", SqlDbType.Int, 1))
            cmd.ExecuteNonQuery()
            ' Output values are readable only after execution. A DBNull here would make DirectCast
            ' throw rather than give Nothing.
            Dim id = DirectCast(cmd.Parameters("@AddressID").Value, Integer?)
            Assert.True(id > 0)

            Dim tbl As New DataTable
            ' Reads the address back through a second procedure on the same connection to confirm
            ' the save.
            Using adapter As New SqlDataAdapter With {.SelectCommand = Proc(conn, "usp_GetAddress", Param("@AddressID", SqlDbType.Int, id))}
                adapter.Fill(tbl)
            End Using
            Assert.Equal("Springfield", tbl.Rows(0).Field(Of String)("TOWN"))
        End Using
    End Sub

    <Fact>
    Public Sub ValidationError_IsNumber50000WithItsMessage()
        Using conn As New SqlConnection(ConnectionString)
            conn.Open()
            ' Saves a user named admin with no key, which the procedure rejects as a duplicate
            ' username.
            Dim cmd = Proc(conn, "usp_Permissions_SaveDBUser",
                           Param("@DBUserID", SqlDbType.Int, Nothing, ParameterDirection.InputOutput),
                           Param("@UserName", SqlDbType.VarChar, "admin"),
                           Param("@UserRoleID", SqlDbType.Int, 1))
            Dim ex = Assert.Throws(Of SqlException)(Sub() cmd.ExecuteNonQuery())
            ' 50000 is the SQL Server number for errors raised with a message string rather than a
            ' message id. The text arrives as the exception's Message.
            Assert.Equal(50000, ex.Number)
            Assert.Equal("* The username 'admin' is already in use", ex.Message)
        End Using
    End Sub

    <Fact>
    Public Sub MissingProcedure_IsNumber2812()
        Using conn As New SqlConnection(ConnectionString)
            conn.Open()
            Dim ex = Assert.Throws(Of SqlException)(Sub() Proc(conn, "usp_GetNoSuchThing").ExecuteNonQuery())
            ' 2812 is SQL Server's error number for an unknown stored procedure.
            Assert.Equal(2812, ex.Number)
            Assert.StartsWith("Could not find stored procedure", ex.Message)
        End Using
    End Sub

    <Fact>
    Public Sub Notice_IsInfoMessage()
        Dim messages As New List(Of String)
        Using conn As New SqlConnection(ConnectionString)
            ' The handler is attached before Open. Notices arrive as InfoMessage events, not
            ' exceptions, during ExecuteNonQuery.
            AddHandler conn.InfoMessage, Sub(sender, e) messages.Add(e.Message)
            conn.Open()
            Proc(conn, "usp_System_ProcessLoginSession_Overnight").ExecuteNonQuery()
        End Using
        Assert.Single(messages)
        ' Only the message's end is checked because its leading count depends on how many sessions
        ' existed.
        Assert.EndsWith("login session(s) deleted", messages(0))
    End Sub
End Class
