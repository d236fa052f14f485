' Saves one client web sign-up record through the stored procedure usp_SaveClient_WebSignUp and
' returns a ProcResult carrying the ClientID that the procedure writes back. Save builds the
' parameter list, opens a fresh connection from the credentials given at construction, runs the
' procedure and reads the output ID. Any error is recorded into the result through Finalise rather
' than thrown to the caller. Save-related cache is expired and the connection closed whether or
' not the call succeeded, and the hourglass callbacks bracket the whole operation. CacheItemList
' and CacheExists keep a thread-safe list of cache entries keyed by ID.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Collections.Concurrent
Imports Microsoft.Data
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.Client_WebSignUp


    Public Class API

        ''' <summary>
        ''' Held for the object's lifetime; every Save call opens its own connection with these
        ''' values.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' BlockingCollection lets several threads add and read entries without extra locking.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Client_WebSignUp"

        Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' Requires exactly one match, so an ID stored twice (Count 2) reports False, the
                ' same as an absent ID.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property
        Public Function Save(ByVal ClientID As Integer?, ByVal EmailAddress As String, ByVal FirstName As String, ByVal LastName As String, ByVal MiddleName As String, ByVal PhoneNo As String, ByVal SocialSecurityNo As String, ByVal UserPassword As String, ByVal PhoneCodeCountryID As Integer?, ByVal WebUID As Integer?, ByVal WorkflowTypeID As Integer?) As ProcResult
            Dim result As ProcResult
            Dim params As New List(Of SqlClient.SqlParameter)
            Dim errorMessage As String = Nothing
            ' Stamped before any work, so failed saves also count as activity.
            RENNONOR.LastActivityDateTime = Now
            Try
                ' InputOutput so the procedure's ClientID can be read back after execution and
                ' returned as the result's value.
                params.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.InputOutput, ClientID))
                params.Add(ParameterHelper.CreateParameter("EmailAddress", SqlDbType.VarChar, ParameterDirection.Input, EmailAddress))
                params.Add(ParameterHelper.CreateParameter("FirstName", SqlDbType.VarChar, ParameterDirection.Input, FirstName))
                params.Add(ParameterHelper.CreateParameter("LastName", SqlDbType.VarChar, ParameterDirection.Input, LastName))
                params.Add(ParameterHelper.CreateParameter("MiddleName", SqlDbType.VarChar, ParameterDirection.Input, MiddleName))
                params.Add(ParameterHelper.CreateParameter("PhoneNo", SqlDbType.VarChar, ParameterDirection.Input, PhoneNo))
                params.Add(ParameterHelper.CreateParameter("SocialSecurityNo", SqlDbType.VarChar, ParameterDirection.Input, SocialSecurityNo))
                params.Add(ParameterHelper.CreateParameter("UserPassword", SqlDbType.VarChar, ParameterDirection.Input, UserPassword))
                params.Add(ParameterHelper.CreateParameter("PhoneCodeCountryID", SqlDbType.Int, ParameterDirection.Input, PhoneCodeCountryID))
                params.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))
                params.Add(ParameterHelper.CreateParameter("WorkflowTypeID", SqlDbType.Int, ParameterDirection.Input, WorkflowTypeID))

                ' The same value sets the command timeout and is stored as the web cache expiry,
                ' so the two stay in step.
                Const expectedCacheExpiryMinutes As Integer = 18080

                result = New ProcResult With {
                    .ProcName = "usp_SaveClient_WebSignUp",
                    .RootName = "Client_WebSignUp",
                    .Parameters = params,
                    .ProcType = Enums.ProcType.SAVE
                }

                ' The null-conditional call does nothing when no handler is assigned; the outer
                ' Finally always hides it again.
                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As New Connection
                Dim sqlCmd As SqlClient.SqlCommand
                Dim sw As Long = Now.Ticks
                Try

                    ' Turning an open failure into an exception routes it to the generic Catch,
                    ' which records it in the result.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    sqlCmd = New SqlClient.SqlCommand() With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(expectedCacheExpiryMinutes),
                        .CommandText = result.ProcName
                    }

                    sqlCmd.Parameters.AddRange(params.ToArray)

                    sqlCmd.ExecuteNonQuery()

                    ' A null output is treated as a failed save and reaches the generic Catch like
                    ' any other error.
                    If sqlCmd.Parameters("@ClientID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for ClientID")
                    Else
                        result.ReturnValue = DirectCast(sqlCmd.Parameters("@ClientID").Value, Integer?)
                    End If

                    ' Only non-web callers record the cache expiry.
                    If Not RENNONOR.IsWeb Then
                        RENNONOR.DataLayer.DBWebCacheExpiry.Save(expectedCacheExpiryMinutes)
                    End If

                    result.Finalise(errorMessage, sw, Nothing, Nothing, Nothing, False)

                Catch sqlexc As SqlClient.SqlException
                    ' SqlException must be caught before Exception, which it derives from, so SQL
                    ' errors reach their own Finalise slot.
                    result.Finalise(errorMessage, sw, Nothing, Nothing, sqlexc, False)
                Catch exc As Exception
                    result.Finalise(errorMessage, sw, Nothing, exc, Nothing, False)
                Finally
                    ' In Finally, so cache is expired even when the save failed.
                    CacheExpiry.ExpireSaveRelatedCache()

                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If

                    conn.Dispose()
                End Try

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
            ' Callers check the returned result for errors instead of catching exceptions.
            Return result
        End Function


    End Class

End Namespace
