' Reads, saves and deletes TemplateFile rows through stored procedures, and keeps recent read
' results in an in-memory list shared by all calls on one instance. Get first drops expired
' entries and then reuses a cached result that can answer the request. Only when none fits does it
' run usp_GetTemplateFile, cap the rows and add the result to the list, and on success it returns
' a filtered copy from ApplyLinq. Save and Delete run their procedure on their own connection and
' then, success or failure, clear the TemplateFile and FileRef_OrphanList caches held by
' RENNONOR.DataLayer. Each call refreshes RENNONOR.LastActivityDateTime, raises the hourglass
' callback around database work and always hides it on exit.
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Constants.Enums
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TemplateFile
    Public Class [API]

        ''' <summary>
        ''' Connection details for every OpenConn call made by Get, Save and Delete.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Cached read results. Get sweeps out expired items and adds fresh ones, and CacheExpiry
        ''' clears the list on the DataLayer instance after saves and deletes.
        ''' </summary>
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "TemplateFile"

        ''' <summary>
        ''' True only when exactly one cached item has this CacheItemID, so both zero and duplicate
        ''' matches give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#Region "Get"
        ''' <summary>
        ''' Get
        ''' </summary>
        ''' <param name="TemplateFileID">TemplateFileID</param>
        ''' <returns>CacheItem containing list of results</returns>
        Public Function [Get](Optional ByVal [TemplateFileID] As Integer? = Nothing) As CacheItem
            Dim outCacheItem As New CacheItem([TemplateFileID])
            outCacheItem.ProcName = "usp_GetTemplateFile"
            outCacheItem.RootName = "TemplateFile"
            outCacheItem.RootDisplayName = "TemplateFile"

            Dim UniqueString As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now
            Try

                'Remove expired items from the general collection
                For n = 1 To Me.CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    ' Each pass takes one item and puts it back only if it has not yet expired.
                    ' The loop bound is read once before the loop, so each item present at the
                    ' start is visited once, and re-added items go to the back.
                    If Me.CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then Me.CacheItemList.Add(taken)
                Next

                Dim cacheResultInUse As CacheItem = Nothing
                ' Latest expiry first, so the most recently cached result that fits wins.
                Dim query = From item In Me.CacheItemList Order By item.ExpiryDateTime Descending
                For Each itemQ In query
                    cacheResultInUse = itemQ
                    ' A truncated result may lack rows, so it is reused only for the very same
                    ' TemplateFileID as matched by GeneralHelpers.ExactMatch.
                    If cacheResultInUse.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(cacheResultInUse.TemplateFileID, TemplateFileID) Then
                            outCacheItem = cacheResultInUse
                            Exit For
                        Else
                            Continue For
                        End If
                    Else
                        ' A complete result fetched without an ID holds every row, so ApplyLinq
                        ' can narrow it to any requested ID.
                        If cacheResultInUse.TemplateFileID Is Nothing OrElse GeneralHelpers.ExactMatch(cacheResultInUse.TemplateFileID, TemplateFileID) Then
                            outCacheItem = cacheResultInUse
                            Exit For
                        End If
                    End If
                Next

                ' Items enter the list only after their table is set below, so a missing table
                ' here means nothing was taken from the cache and the database is queried.
                If outCacheItem.MasterData Is Nothing Then
                    ' The current tick count becomes the CacheItemID, which is what CacheExists
                    ' looks up.
                    outCacheItem.CacheItemID = DateTime.Now.Ticks
                    ' Timeout, expiry minutes and row cap all come from the DataLayer settings for
                    ' TemplateFile_Get.
                    outCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(ObjectName.TemplateFile_Get)
                    outCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(ObjectName.TemplateFile_Get)
                    outCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(ObjectName.TemplateFile_Get)

                    Dim catConn As New Connection
                    Dim selectCmd As SqlCommand
                    Dim adapter As New SqlDataAdapter

                    Dim outDataTable As New DataTable

                    Dim itemID As Long = DateTime.Now.Ticks
                    outCacheItem.Parameters = outCacheItem.SQLParameters
                    Try

                        RENNONOR.ShowDALHourGlass?.Invoke()

                        ' OpenConn reports failure through its return value, so its
                        ' ConnectionError text is rethrown and lands in the generic catch below.
                        If Not catConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(catConn.ConnectionError)
                        End If

                        selectCmd = New SqlCommand With {.Connection = catConn.Conn,
                                                         .CommandType = CommandType.StoredProcedure,
                                                         .CommandTimeout = outCacheItem.QueryTimeout,
                                                         .CommandText = outCacheItem.ProcName}

                        selectCmd.Parameters.AddRange(outCacheItem.SQLParameters.ToArray)

                        adapter.SelectCommand = selectCmd
                        ' BeginLoadData suspends notifications, index maintenance and constraints
                        ' while Fill loads the rows.
                        outDataTable.BeginLoadData()
                        adapter.Fill(outDataTable)
                        outDataTable.EndLoadData()

                        Dim actualRows = outDataTable.Rows.Count
                        ' Example: with MaxRows 500 and 730 rows returned, IsMaxRows is set and
                        ' only the first 500 rows are kept. If MaxRows is Nothing, the comparison
                        ' is not True and nothing is cut.
                        If actualRows > outCacheItem.MaxRows Then
                            'Result set too big
                            outCacheItem.IsMaxRows = True
                            outDataTable = outDataTable.AsEnumerable.Take(outCacheItem.MaxRows.Value).CopyToDataTable
                        End If

                        outCacheItem.MasterData = outDataTable

                        ' Only a fill that got this far is cached, so a failure never reaches the
                        ' list.
                        Me.CacheItemList.Add(outCacheItem)

                        outCacheItem.Finalise(UniqueString, itemID)

                    Catch expSQL As SqlException
                        ' Errors are recorded on the item by Finalise rather than rethrown, and
                        ' the Success check below then returns that item as it is.
                        outCacheItem.Finalise(UniqueString, itemID, Nothing, Nothing, expSQL)
                    Catch exp As Exception
                        outCacheItem.Finalise(UniqueString, itemID, Nothing, exp)
                    Finally
                        If catConn IsNot Nothing Then
                            catConn.CloseConn()
                        End If
                        catConn.Dispose()
                        adapter.Dispose()
                    End Try

                    ' A failed fetch is returned directly, skipping ApplyLinq.
                    If Not outCacheItem.Success Then
                        Return outCacheItem
                    End If

                End If

                If outCacheItem.IsMaxRows Then
                    ' Raised for truncated results whether they came from the cache or from a
                    ' fresh fetch.
                    RENNONOR.HandleDALIsMaxRows?.Invoke(outCacheItem)
                End If

                ' Callers receive a new item with its own table, so changes to it leave the cached
                ' copy untouched.
                Return outCacheItem.ApplyLinq(TemplateFileID)

            Finally
                ' Runs on every exit, including early returns and Get calls that never showed the
                ' hourglass.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function
#End Region

#Region "Save"
        ''' <summary>
        ''' Saves current TemplateFile
        ''' </summary>
        ''' <param name="FileRefID">FileRefID, TemplateDesc, TemplateFileID, TemplateName</param>
        Public Function Save(ByVal FileRefID As Integer?, ByVal TemplateDesc As String, ByVal TemplateFileID As Integer?, ByVal TemplateName As String) As ProcResult

            Dim outParameters As New List(Of SqlParameter)
            Dim UniqueString As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now
            Try

                outParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("FileRefID", SqlDbType.Int, ParameterDirection.Input, FileRefID))
                outParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("TemplateDesc", SqlDbType.VarChar, ParameterDirection.Input, TemplateDesc))
                ' InputOutput sends the given ID, which may be Nothing, and receives the ID the
                ' procedure sets, which is read back after execution.
                outParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("TemplateFileID", SqlDbType.Int, ParameterDirection.InputOutput, TemplateFileID))
                outParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("TemplateName", SqlDbType.VarChar, ParameterDirection.Input, TemplateName))

                Dim outProcResult = New ProcResult With {.ProcName = "usp_SaveTemplateFile",
                                                         .RootName = "TemplateFile",
                                                         .Parameters = outParameters,
                                                         .ProcType = ProcType.SAVE}

                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim saveConn As New Connection
                Dim saveCmd As SqlCommand

                Dim itemID As Long = DateTime.Now.Ticks
                Try

                    If Not saveConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(saveConn.ConnectionError)
                    End If

                    saveCmd = New SqlCommand With {.Connection = saveConn.Conn,
                                                   .CommandType = CommandType.StoredProcedure,
                                                   .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(ObjectName.TemplateFile_Save),
                                                   .CommandText = outProcResult.ProcName}
                    saveCmd.Parameters.AddRange(outParameters.ToArray)
                    saveCmd.ExecuteNonQuery()

                    ' The lookup by @TemplateFileID relies on the parameter helper having given
                    ' the parameter that name. A DBNull here is treated as a failed save and
                    ' recorded through the generic catch.
                    If saveCmd.Parameters("@TemplateFileID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for TemplateFileID")
                    End If
                    ' ReturnValue carries the saved row's ID back to the caller.
                    outProcResult.ReturnValue = saveCmd.Parameters("@TemplateFileID").Value

                    outProcResult.Finalise(UniqueString, itemID)

                Catch expSQL As SqlException
                    outProcResult.Finalise(UniqueString, itemID, Nothing, Nothing, expSQL)
                Catch exp As Exception
                    outProcResult.Finalise(UniqueString, itemID, Nothing, exp)
                Finally
                    ' Runs in Finally, so the TemplateFile and FileRef_OrphanList caches are
                    ' cleared even when the save failed.
                    CacheExpiry.ExpireSaveRelatedCache()
                    If saveConn IsNot Nothing Then
                        saveConn.CloseConn()
                    End If
                    saveConn.Dispose()
                End Try
                ' Connection and database failures are recorded on the ProcResult by Finalise, so
                ' the caller gets a result rather than an exception for them.
                Return outProcResult
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function
#End Region

#Region "Delete"
        ''' <summary>
        ''' Delete
        ''' </summary>
        ''' <param name="TemplateFileID">TemplateFileID</param>
        Public Function Delete(ByVal TemplateFileID As Integer?) As ProcResult

            Dim outParameters As New List(Of SqlParameter)
            Dim UniqueString As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now
            Try
                outParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("TemplateFileID", SqlDbType.Int, ParameterDirection.Input, TemplateFileID))

                Dim outProcResult = New ProcResult With {.ProcName = "usp_DeleteTemplateFile",
                                                         .RootName = "TemplateFile",
                                                         .Parameters = outParameters,
                                                         .ProcType = ProcType.DELETE}

                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim deleteConn As New Connection
                Dim deleteCmd As SqlCommand

                Dim itemID As Long = DateTime.Now.Ticks
                Try

                    If Not deleteConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(deleteConn.ConnectionError)
                    End If

                    deleteCmd = New SqlCommand With {.Connection = deleteConn.Conn,
                                                     .CommandType = CommandType.StoredProcedure,
                                                     .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(ObjectName.TemplateFile_Delete),
                                                     .CommandText = outProcResult.ProcName}
                    deleteCmd.Parameters.AddRange(outParameters.ToArray)
                    ' No output is read back, so success is judged only by the absence of an
                    ' exception.
                    deleteCmd.ExecuteNonQuery()

                    outProcResult.Finalise(UniqueString, itemID)

                Catch expSQL As SqlException
                    outProcResult.Finalise(UniqueString, itemID, Nothing, Nothing, expSQL)
                Catch exp As Exception
                    outProcResult.Finalise(UniqueString, itemID, Nothing, exp)
                Finally
                    ' As in Save, the related caches are cleared whether or not the delete
                    ' succeeded.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    If deleteConn IsNot Nothing Then
                        deleteConn.CloseConn()
                    End If
                    deleteConn.Dispose()
                End Try
                Return outProcResult
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function
#End Region

    End Class
End Namespace
