' Reads, saves and deletes question-set rows through three stored procedures, keeping read results
' in an in-memory cache. Get drops expired entries and returns the remaining cached item with the
' latest expiry. When none remains, it runs usp_GetQuestionSet, trims the rows to the configured
' maximum and caches the result. Save and Delete each run their procedure and report the outcome
' in a ProcResult. They then call a CacheExpiry method in a Finally block, which clears this
' silo's cache and eight related ones so the next Get queries the database again.
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.QuestionSet

    Public Class API

#Region "Private Fields"

        ''' <summary>
        ''' Connection details passed to OpenConn by every procedure call on this instance.
        ''' </summary>
        Private ReadOnly _appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials

#End Region

#Region "Internal Properties"

        ''' <summary>
        ''' Filled by Get and emptied by the CacheExpiry methods through the data layer; a
        ''' BlockingCollection allows concurrent take and add.
        ''' </summary>
        Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "QuestionSet"

#End Region

#Region "Public Properties"

        ''' <summary>
        ''' True only when exactly one cached item has this id; no match and a duplicate id both
        ''' give False.
        ''' </summary>
        Default Public Readonly Property CacheExists(id As Int64) As Boolean
            Get
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

#Region "Constructors"

        Public Sub New(appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Always returns a CacheItem: a cached one, a freshly loaded one, or one whose failure has
        ''' been recorded by Finalise.
        ''' </summary>
        Public Function [Get]() As CacheItem

            'Instantiate CacheItem object
            Dim ci As New CacheItem With {.ProcName = "usp_GetQuestionSet",
                                          .RootName = "QuestionSet",
                                          .RootDisplayName = "QuestionSet"}

            Dim procName As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                ' Expire old cached data
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                ' Get the most recently added cached data
                For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    ci = cachedItem
                    Exit For
                Next

                ' MasterData being Nothing marks a cache miss.
                If ci.MasterData Is Nothing Then

                    ' Cached data doesn't exist, execute the procedure
                    ci.CacheItemID = DateTime.Now.Ticks
                    ' Timeout, cache lifetime and row limit all come from the data layer's
                    ' per-procedure settings for usp_GetQuestionSet.
                    ci.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetQuestionSet)
                    ci.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetQuestionSet)
                    ci.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetQuestionSet)

                    ' Build SqlConnection, SqlCommand and SqlDataAdapter objects
                    Dim conn As New TELRAREL.Common.DAL.Framework.Connection
                    Dim cmd As Microsoft.Data.SqlClient.SqlCommand
                    Dim adp As New Microsoft.Data.SqlClient.SqlDataAdapter
                    Dim dt As New Data.DataTable
                    Dim procStart As Long = DateTime.Now.Ticks
                    ' SQLParameters builds a new list on each access; for this procedure the list
                    ' is empty.
                    ci.Parameters = ci.SQLParameters

                    Try

                        ' The busy indicator is shown only on a cache miss, but the outer Finally
                        ' hides it on every call, cache hits included.
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        If conn.OpenConn(_appDbCredentials.Server,
                                      _appDbCredentials.Database,
                                      _appDbCredentials.UserName,
                                      _appDbCredentials.Password) = False Then
                            Throw New Exception(conn.ConnectionError)
                        End If

                        ' Configure SqlCommand and SqlDataAdapter objects
                        cmd = New Microsoft.Data.SqlClient.SqlCommand With {.Connection = conn.Conn,
                                                                            .CommandType = CommandType.StoredProcedure,
                                                                            .CommandTimeout = ci.QueryTimeout,
                                                                            .CommandText = ci.ProcName}
                        cmd.Parameters.AddRange(ci.SQLParameters.ToArray)
                        adp.SelectCommand = cmd

                        ' Execute the procedure
                        dt.BeginLoadData()
                        adp.Fill(dt)
                        dt.EndLoadData()

                        ' Assign data returned to CacheItem
                        ' Limit the number of rows returned
                        Dim totalRows As Integer = dt.Rows.Count
                        ' Example: with MaxRows 500 and 650 rows returned, IsMaxRows becomes True
                        ' and only the first 500 rows are kept. Exactly 500 rows are left
                        ' untouched.
                        If totalRows > ci.MaxRows Then
                            ci.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(ci.MaxRows).CopyToDataTable
                        End If
                        ci.MasterData = dt

                        ' Cache the returned data
                        CacheItemList.Add(ci)

                        ci.Finalise(procName, procStart, Nothing, Nothing, Nothing, False)

                    Catch sqlEx As Microsoft.Data.SqlClient.SqlException

                        ci.Finalise(procName, procStart, Nothing, Nothing, sqlEx, False)

                    Catch ex As Exception

                        ci.Finalise(procName, procStart, Nothing, ex, Nothing, False)

                    Finally

                        ' Connection and adapter are released whether or not the load succeeded.
                        If Not conn Is Nothing Then
                            conn.CloseConn()
                        End If
                        conn.Dispose()
                        adp.Dispose()

                    End Try

                    ' Don't continue if an error occured
                    If ci.Success = False Then
                        Return ci
                    End If

                End If

                ' A cached item keeps its IsMaxRows flag, so the handler runs again on each cache
                ' hit of a trimmed result.
                If ci.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(ci)
                End If

                ' Return the first data found in cache or retrieved above.
                Return ci

            Finally

                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function

        ''' <summary>
        ''' Writes one question-set row and puts the QuestionID the procedure sends back into
        ''' ReturnValue.
        ''' </summary>
        Public Function Save(QuestionID As Integer?, _
                              QuestionText As String, _
                              SortOrder As Integer?, _
                              ReportSectionID As Integer?) As TELRAREL.Common.DAL.Framework.ProcResult

            Dim procParams As New List(Of Microsoft.Data.SqlClient.SqlParameter)
            Dim procName As String = Nothing
            Dim procResult As TELRAREL.Common.DAL.Framework.ProcResult = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                ' Build procedure parameters
                procParams.Add(Helpers.ParameterHelper.CreateParameter("QuestionID", Data.SqlDbType.Int, ParameterDirection.InputOutput, QuestionID))
                procParams.Add(Helpers.ParameterHelper.CreateParameter("QuestionText", Data.SqlDbType.VarChar, ParameterDirection.Input, QuestionText))
                procParams.Add(Helpers.ParameterHelper.CreateParameter("SortOrder", Data.SqlDbType.Int, ParameterDirection.Input, SortOrder))
                procParams.Add(Helpers.ParameterHelper.CreateParameter("ReportSectionID", Data.SqlDbType.Int, ParameterDirection.Input, ReportSectionID))

                procResult = New TELRAREL.Common.DAL.Framework.ProcResult With {.ProcName = "usp_SaveQuestionSet",
                                                                             .RootName = "QuestionSet",
                                                                             .Parameters = procParams,
                                                                             .ProcType = [TELRAREL].Common.DAL.Constants.Enums.ProcType.SAVE}

                RENNONOR.ShowDALHourGlass?.Invoke()

                ' Build SqlConnection and SqlCommand objects
                Dim conn As New TELRAREL.Common.DAL.Framework.Connection
                Dim cmd As Microsoft.Data.SqlClient.SqlCommand
                Dim procStart As Long = DateTime.Now.Ticks
                Try

                    ' Open database connection and configure SqlCommand
                    If conn.OpenConn(_appDbCredentials.Server,
                                  _appDbCredentials.Database,
                                  _appDbCredentials.UserName,
                                  _appDbCredentials.Password) = False Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd = New Microsoft.Data.SqlClient.SqlCommand With {.Connection = conn.Conn,
                                                                        .CommandType = CommandType.StoredProcedure,
                                                                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveQuestionSet),
                                                                        .CommandText = procResult.ProcName}
                    cmd.Parameters.AddRange(procParams.ToArray)
                    cmd.ExecuteNonQuery()

                    ' Check for a return value and add it to the ProcResult
                    If cmd.Parameters("@QuestionID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for QuestionID")
                    Else
                        procResult.ReturnValue = cmd.Parameters("@QuestionID").Value
                    End If

                    ' Only when IsWeb is False is this procedure recorded through
                    ' DBWebCacheExpiry.Save.
                    If RENNONOR.IsWeb = False Then
                        RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveQuestionSet)
                    End If
                    procResult.Finalise(procName, procStart, Nothing, Nothing, Nothing, False)

                Catch sqlEx As Microsoft.Data.SqlClient.SqlException

                    procResult.Finalise(procName, procStart, Nothing, Nothing, sqlEx, False)

                Catch ex As Exception

                    procResult.Finalise(procName, procStart, Nothing, ex, Nothing, False)

                Finally

                    ' In Finally, so the caches are emptied even when the save failed.
                    CacheExpiry.ExpireSaveRelatedCache()
                    If Not conn Is Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()

                End Try

                Return procResult

            Finally

                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function

        ''' <summary>
        ''' Removes the question-set row with this QuestionID and reports the outcome without a
        ''' return value.
        ''' </summary>
        Public Function Delete(QuestionID As Integer?) As TELRAREL.Common.DAL.Framework.ProcResult

            Dim procParams As New List(Of Microsoft.Data.SqlClient.SqlParameter)
            Dim procName As String = Nothing
            Dim procResult As TELRAREL.Common.DAL.Framework.ProcResult = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                ' Build procedure parameters
                procParams.Add(Helpers.ParameterHelper.CreateParameter("QuestionID", Data.SqlDbType.Int, ParameterDirection.Input, QuestionID))

                procResult = New TELRAREL.Common.DAL.Framework.ProcResult With {.ProcName = "usp_DeleteQuestionSet",
                                                                             .RootName = "QuestionSet",
                                                                             .Parameters = procParams,
                                                                             .ProcType = [TELRAREL].Common.DAL.Constants.Enums.ProcType.DELETE}

                RENNONOR.ShowDALHourGlass?.Invoke()

                ' Build SqlConnection and SqlCommand objects
                Dim conn As New TELRAREL.Common.DAL.Framework.Connection
                Dim cmd As Microsoft.Data.SqlClient.SqlCommand
                Dim procStart As Long = DateTime.Now.Ticks
                Try

                    ' Open database connection and configure SqlCommand
                    If conn.OpenConn(_appDbCredentials.Server,
                                  _appDbCredentials.Database,
                                  _appDbCredentials.UserName,
                                  _appDbCredentials.Password) = False Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd = New Microsoft.Data.SqlClient.SqlCommand With {.Connection = conn.Conn,
                                                                        .CommandType = CommandType.StoredProcedure,
                                                                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteQuestionSet),
                                                                        .CommandText = procResult.ProcName}
                    cmd.Parameters.AddRange(procParams.ToArray)
                    ' No output parameter is read back, unlike Save.
                    cmd.ExecuteNonQuery()

                    ' Only when IsWeb is False is this procedure recorded through
                    ' DBWebCacheExpiry.Save.
                    If RENNONOR.IsWeb = False Then
                        RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_DeleteQuestionSet)
                    End If
                    procResult.Finalise(procName, procStart, Nothing, Nothing, Nothing, False)

                Catch sqlEx As Microsoft.Data.SqlClient.SqlException

                    procResult.Finalise(procName, procStart, Nothing, Nothing, sqlEx, False)

                Catch ex As Exception

                    procResult.Finalise(procName, procStart, Nothing, ex, Nothing, False)

                Finally

                    ' In Finally, so the caches are emptied even when the delete failed.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    If Not conn Is Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()

                End Try

                Return procResult

            Finally

                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function

#End Region

    End Class

    ''' <summary>
    ''' Empties cached lists held by the data layer so their next reads go to the database.
    ''' </summary>
    Public Class CacheExpiry

        ''' <summary>
        ''' Clears nine lists, among them this silo's own QuestionSet cache and WinScreen.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()

            RENNONOR.DataLayer.QuestionSet.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturnTypeCaption_All.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturnTypeCaption_List.CacheItemList.Clear()
            RENNONOR.DataLayer.WinScreen.CacheItemList.Clear()

        End Sub

        ''' <summary>
        ''' Clears the same nine lists as ExpireSaveRelatedCache.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()

            RENNONOR.DataLayer.QuestionSet.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturnTypeCaption_All.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturnTypeCaption_List.CacheItemList.Clear()
            RENNONOR.DataLayer.WinScreen.CacheItemList.Clear()

        End Sub

    End Class

    ''' <summary>
    ''' Cache entry for usp_GetQuestionSet; the base class holds the data, settings and outcome used
    ''' by Get.
    ''' </summary>
    Public Class CacheItem
        Inherits Framework.CacheItem

#Region "Public Properties"

        ''' <summary>
        ''' Builds a new, empty list on each access, so every command gets its own parameter
        ''' collection.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
            Get
                Dim params As New List(Of Microsoft.Data.SqlClient.SqlParameter)

                Return params

            End Get
        End Property

        ''' <summary>
        ''' A fresh copy of SQLParameters, and therefore also empty.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
            Get
                Dim params As New List(Of Microsoft.Data.SqlClient.SqlParameter)

                params.AddRange(SQLParameters)

                Return params

            End Get
        End Property

#End Region

    End Class

    ''' <summary>
    ''' Upper-case names for the four values that Save passes to usp_SaveQuestionSet.
    ''' </summary>
    Public Module Fields

        Public QUESTIONID As String = "QUESTIONID"
        Public QUESTIONTEXT As String = "QUESTIONTEXT"
        Public SORTORDER As String = "SORTORDER"
        Public REPORTSECTIONID As String = "REPORTSECTIONID"

    End Module

End Namespace
