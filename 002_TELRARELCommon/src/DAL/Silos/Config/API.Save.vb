Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Constants

Namespace DAL.Silos.Config
Partial Public Class API

    ''' <summary>
    ''' Saves the settings the Total Tax Options screen edits through usp_System_SaveConfig.
    ''' ConfigID goes in and comes back, and its returned value becomes ReturnValue. A WebUID is
    ''' checked for role security first; the related caches are expired whether or not the save
    ''' worked.
    ''' </summary>
    Public Function Save(ConfigID As Integer?,
                         CurrentDateTime As Date?,
                         EngagementLetterCCEmailAddress As String,
                         ETOTaxReturnNotificationEmailAddress As String,
                         EUSTTaxReturnNotificationEmailAddress As String,
                         FFTaxReturnNotificationEmailAddress As String,
                         IsWebsiteOffline As Boolean?,
                         TestEmailAddress As String,
                         TrainingTaxReturnNotificationEmailAddress As String,
                         Optional WebUID As Integer? = Nothing) As ProcResult
        ' After execution, the ConfigID output is read back by the name @ConfigID, so that lookup
        ' must stay in step with the parameter name used here.
        Dim params As New List(Of SqlParameter)
        ' This stays Nothing when no WebUID is given. Otherwise it holds the user's composite
        ' name, which is passed to every Finalise call below.
        Dim currentUsername As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now

        Try
            ' InputOutput so the procedure can hand back the config ID it saved.
            params.Add(ParameterHelper.CreateParameter("ConfigID", SqlDbType.Int, ParameterDirection.InputOutput, ConfigID))
            params.Add(ParameterHelper.CreateParameter("CurrentDateTime", SqlDbType.DateTime, ParameterDirection.Input, CurrentDateTime))
            params.Add(ParameterHelper.CreateParameter("EngagementLetterCCEmailAddress", SqlDbType.VarChar, ParameterDirection.Input, EngagementLetterCCEmailAddress))
            params.Add(ParameterHelper.CreateParameter("ETOTaxReturnNotificationEmailAddress", SqlDbType.VarChar, ParameterDirection.Input, ETOTaxReturnNotificationEmailAddress))
            params.Add(ParameterHelper.CreateParameter("EUSTTaxReturnNotificationEmailAddress", SqlDbType.VarChar, ParameterDirection.Input, EUSTTaxReturnNotificationEmailAddress))
            params.Add(ParameterHelper.CreateParameter("FFTaxReturnNotificationEmailAddress", SqlDbType.VarChar, ParameterDirection.Input, FFTaxReturnNotificationEmailAddress))
            params.Add(ParameterHelper.CreateParameter("IsWebsiteOffline", SqlDbType.Bit, ParameterDirection.Input, IsWebsiteOffline))
            params.Add(ParameterHelper.CreateParameter("TestEmailAddress", SqlDbType.VarChar, ParameterDirection.Input, TestEmailAddress))
            params.Add(ParameterHelper.CreateParameter("TrainingTaxReturnNotificationEmailAddress", SqlDbType.VarChar, ParameterDirection.Input, TrainingTaxReturnNotificationEmailAddress))
            ' WebUID is sent to the procedure as well as being used for the role check below;
            ' Nothing is passed through when it is absent.
            params.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            ' The result is built before the security checks, so a refusal comes back as the same
            ' SAVE-type ProcResult with an error message and no start ticks.
            Dim result As New ProcResult With {
                .ProcName = "usp_System_SaveConfig",
                .RootName = "Config",
                .Parameters = params,
                .ProcType = Enums.ProcType.SAVE
            }

            'RoleSecurity
            If WebUID IsNot Nothing Then
                ' If the user lookup fails, the method returns here: no connection is opened and
                ' CacheExpiry.ExpireSaveRelatedCache is not called on this path.
                With RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not .Success Then
                        result.Finalise(currentUsername, , .ExtendedErrorMessage)
                        Return result
                    End If
                    ' Only the first returned row is read, for both the user name and the
                    ' USERROLEID used in the next check.
                    currentUsername = .Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    ' Checks full access for the user's role. A failed lookup and an empty result
                    ' are reported separately: the first passes on the lookup's error, the second
                    ' gives the permission message.
                    With RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, .Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                        If Not .Success Then
                            result.Finalise(currentUsername, , .ExtendedErrorMessage)
                            Return result
                        End If
                        If IsEmpty(.Data) Then
                            result.Finalise(currentUsername, , "The current user does not have role security permission to edit this data")
                            Return result
                        End If
                    End With
                End With
            End If

            ' The hourglass is shown only after security passes. Refused calls still go through
            ' the outer Finally, which hides it.
            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim conn As New Connection
            Dim cmd As SqlCommand
            Dim queryStart As Long = Date.Now.Ticks

            Try
                ' A failed open becomes an exception so the generic catch finalises it like any
                ' other error, and the procedure is never run.
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_System_SaveConfig), .CommandText = result.ProcName}
                cmd.Parameters.AddRange(params.ToArray)
                cmd.ExecuteNonQuery()

                ' A DBNull ConfigID after the procedure has run is treated as an error. The save
                ' is then reported as failed and the web cache expiry record is skipped.
                If cmd.Parameters("@ConfigID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for ConfigID")
                Else
                    ' ReturnValue carries the saved ID. For example, Nothing going in with 7
                    ' coming back sets ReturnValue to 7.
                    result.ReturnValue = CType(cmd.Parameters("@ConfigID").Value, Integer?)
                End If

                ' The web cache expiry is recorded only when not running as web.
                If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_System_SaveConfig)

                ' This line is reached only when execution, the ConfigID read and any web cache
                ' expiry save have all succeeded.
                result.Finalise(currentUsername, queryStart, Nothing, Nothing, Nothing, False)
            Catch ex2 As SqlException
                ' A SqlException goes into its own Finalise argument and any other exception into
                ' the one before it; neither is rethrown.
                result.Finalise(currentUsername, queryStart, Nothing, Nothing, ex2, False)
            Catch ex1 As Exception
                result.Finalise(currentUsername, queryStart, Nothing, ex1, Nothing, False)
            Finally
                ' Runs on success and on failure, so related cache is expired even when the save
                ' threw.
                CacheExpiry.ExpireSaveRelatedCache()
                conn?.CloseConn()
                conn.Dispose()
            End Try

            Return result

        Finally
            ' This runs on every return, including the role-security refusals that happen before
            ' the hourglass is shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace
