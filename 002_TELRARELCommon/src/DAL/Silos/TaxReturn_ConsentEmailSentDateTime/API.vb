' Saves the consent email sent time for a tax return through one stored procedure, and keeps a
' thread-safe list of cached items keyed by ID. Save passes the tax return ID both in and out,
' reads the returned ID into a ProcResult, and records success or failure on that result. Around
' each call it updates the last activity time, shows and hides the busy indicator, and expires
' save-related cache.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_ConsentEmailSentDateTime
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxReturn_ConsentEmailSentDateTime"

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' Counts matches rather than testing existence, so an ID that appears twice in the
                ' list reports False, just as an absent one does.
                Return (Aggregate item In CacheItemList Where item.CacheItemID = id Into Count()) = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub


        Public Function Save(TaxReturnID As Int32?) As ProcResult
            Dim procParameters As New List(Of SqlParameter)
            Dim outReadError As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now
            Try
                procParameters.Add(Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))

                Dim procResult As New ProcResult With {.ProcName = "usp_SaveTaxReturn_ConsentEmailSentDateTime", .RootName = "TaxReturn_ConsentEmailSentDateTime", .Parameters = procParameters, .ProcType = Enums.ProcType.SAVE}
                RENNONOR.ShowDALHourGlass?.Invoke()
                Dim cn As New Connection
                Dim cm As SqlCommand
                Dim t As Long
                t = DateTime.Now.Ticks
                Try
                    ' A failed open becomes an exception, so the inner Catch records it on the
                    ' result and the command never runs.
                    If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(cn.ConnectionError)
                    End If

                    cm = New SqlCommand With {
                        .Connection = cn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveTaxReturn_ConsentEmailSentDateTime),
                        .CommandText = procResult.ProcName
                    }


                    cm.Parameters.AddRange(procParameters.ToArray)
                    cm.ExecuteNonQuery()
                    ' The procedure must hand the ID back. A null output counts as a failure and
                    ' reaches procResult through the generic Catch.
                    If cm.Parameters("@TaxReturnID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for TaxReturnID")
                    Else
                        procResult.ReturnValue = DirectCast(cm.Parameters("@TaxReturnID").Value, Integer?)
                    End If

                    ' Only non-web clients record a web cache expiry for this procedure.
                    If Not RENNONOR.IsWeb Then
                        RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveTaxReturn_ConsentEmailSentDateTime)
                    End If

                    procResult.Finalise(outReadError, t)
                Catch SqlEx As SqlException
                    procResult.Finalise(outReadError, t, sqlE:=SqlEx)
                Catch ex As Exception
                    procResult.Finalise(outReadError, t, e:=ex)
                Finally
                    ' This runs whether the save succeeded or failed, so related cache is expired
                    ' even after an error.
                    CacheExpiry.ExpireSaveRelatedCache()
                    If cn IsNot Nothing Then cn.CloseConn()
                    cn.Dispose()
                End Try

                Return procResult
            Finally
                ' The outer Finally hides the busy indicator on every path, including an exception
                ' thrown before the inner Try.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class
End Namespace
