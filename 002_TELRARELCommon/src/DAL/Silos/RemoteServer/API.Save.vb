Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Constants

Namespace DAL.Silos.RemoteServer
Partial Public Class API

    ''' <summary>
    ''' Saves one remote server through usp_System_SaveRemoteServer. A null RemoteServerID adds a
    ''' server; RemoteServerID comes back as ReturnValue. A WebUID is checked for role security
    ''' first; the related caches are expired whether or not the save worked.
    ''' </summary>
    Public Function Save(RemoteServerID As Integer?,
                         RemoteServerName As String,
                         RemoteServerTypeID As Integer?,
                         ServerName As String,
                         Port As Integer?,
                         UserName As String,
                         LoginPassword As String,
                         DisplayName As String,
                         EmailSignature As String,
                         IsSecure As Boolean?,
                         RootFolder As String,
                         UNCFolder As String,
                         Optional WebUID As Integer? = Nothing) As ProcResult
        ' The order here is the order the parameters are added to the command.
        Dim params As New List(Of SqlParameter)
        ' Stays Nothing when no WebUID is given, so Finalise then records no user name.
        Dim currentUsername As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now

        Try
            ' InputOutput so the procedure can hand back the ID of a new server.
            params.Add(ParameterHelper.CreateParameter("RemoteServerID", SqlDbType.Int, ParameterDirection.InputOutput, RemoteServerID))
            params.Add(ParameterHelper.CreateParameter("RemoteServerName", SqlDbType.VarChar, ParameterDirection.Input, RemoteServerName))
            params.Add(ParameterHelper.CreateParameter("RemoteServerTypeID", SqlDbType.Int, ParameterDirection.Input, RemoteServerTypeID))
            params.Add(ParameterHelper.CreateParameter("ServerName", SqlDbType.VarChar, ParameterDirection.Input, ServerName))
            params.Add(ParameterHelper.CreateParameter("Port", SqlDbType.Int, ParameterDirection.Input, Port))
            params.Add(ParameterHelper.CreateParameter("UserName", SqlDbType.VarChar, ParameterDirection.Input, UserName))
            params.Add(ParameterHelper.CreateParameter("LoginPassword", SqlDbType.VarChar, ParameterDirection.Input, LoginPassword))
            params.Add(ParameterHelper.CreateParameter("DisplayName", SqlDbType.VarChar, ParameterDirection.Input, DisplayName))
            params.Add(ParameterHelper.CreateParameter("EmailSignature", SqlDbType.VarChar, ParameterDirection.Input, EmailSignature))
            params.Add(ParameterHelper.CreateParameter("IsSecure", SqlDbType.Bit, ParameterDirection.Input, IsSecure))
            params.Add(ParameterHelper.CreateParameter("RootFolder", SqlDbType.VarChar, ParameterDirection.Input, RootFolder))
            params.Add(ParameterHelper.CreateParameter("UNCFolder", SqlDbType.VarChar, ParameterDirection.Input, UNCFolder))
            ' WebUID is passed to the procedure as well, as Nothing when absent.
            params.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            Dim result As New ProcResult With {
                .ProcName = "usp_System_SaveRemoteServer",
                .RootName = "RemoteServer",
                .Parameters = params,
                .ProcType = Enums.ProcType.SAVE
            }

            'RoleSecurity
            If WebUID IsNot Nothing Then
                ' A failed user lookup stops the save before any connection is opened, passing on
                ' the lookup's error message.
                With RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not .Success Then
                        ' The start-ticks argument is skipped because no query has run yet.
                        result.Finalise(currentUsername, , .ExtendedErrorMessage)
                        Return result
                    End If
                    ' From here on, this name is recorded with every Finalise call, including
                    ' failures.
                    currentUsername = .Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    ' The role ID comes from the same user row that supplied the name.
                    With RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, .Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                        If Not .Success Then
                            result.Finalise(currentUsername, , .ExtendedErrorMessage)
                            Return result
                        End If
                        ' Empty data from the full-access check counts as a refusal, and no save
                        ' is attempted.
                        If IsEmpty(.Data) Then
                            result.Finalise(currentUsername, , "The current user does not have role security permission to edit this data")
                            Return result
                        End If
                    End With
                End With
            End If

            ' Shown only once security has passed. The early returns above still run the outer
            ' Finally, so HideDALHourGlass is called for them too.
            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim conn As New Connection
            Dim cmd As SqlCommand
            ' Start of the timed part, handed to each Finalise below.
            Dim queryStart As Long = Date.Now.Ticks

            Try
                ' A failed open becomes an exception that the general Catch reports.
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_System_SaveRemoteServer), .CommandText = result.ProcName}
                cmd.Parameters.AddRange(params.ToArray)
                ' The output value is read only after the procedure has completed.
                cmd.ExecuteNonQuery()

                ' If the procedure leaves the output as DBNull, the save is reported as failed
                ' through the general Catch, even though ExecuteNonQuery completed.
                If cmd.Parameters("@RemoteServerID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for RemoteServerID")
                Else
                    ' For example, a call with RemoteServerID Nothing, where the procedure writes
                    ' 42 to the output, returns ReturnValue 42. For an update, the ID passed in is
                    ' read back.
                    result.ReturnValue = CType(cmd.Parameters("@RemoteServerID").Value, Integer?)
                End If

                ' The web cache expiry is recorded only when not running as web.
                If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_System_SaveRemoteServer)

                result.Finalise(currentUsername, queryStart, Nothing, Nothing, Nothing, False)
            Catch ex2 As SqlException
                ' SQL errors fill the fifth argument and other errors the fourth.
                result.Finalise(currentUsername, queryStart, Nothing, Nothing, ex2, False)
            Catch ex1 As Exception
                result.Finalise(currentUsername, queryStart, Nothing, ex1, Nothing, False)
            Finally
                ' Runs on success and on failure, so related cache is expired even when the save
                ' threw.
                CacheExpiry.ExpireSaveRelatedCache()
                ' The related list above does not name this silo's own cache, so it is cleared here.
                CacheItemList.Clear()
                conn?.CloseConn()
                conn.Dispose()
            End Try

            ' Errors are carried in the result and never rethrown.
            Return result

        Finally
            ' Runs after every return above, including the security refusals.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace
