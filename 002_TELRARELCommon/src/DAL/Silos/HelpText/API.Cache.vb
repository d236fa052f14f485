' Reads and maintains help text records. Get serves reads from an in-memory list of cached result
' sets, dropping expired entries first and calling usp_GetHelpText only when no cached set fits
' the requested ScreenControlID. Save and Delete run their stored procedures directly. Each method
' opens its own connection from the constructor's credentials and reports the outcome through
' Finalise on the returned object. Save and Delete then expire related caches in their Finally
' blocks, whether or not the procedure succeeded.
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports System.Data
Imports Microsoft.Data.SqlClient
Imports GH = TELRAREL.Common.Helpers.GeneralHelpers

Namespace DAL.Silos.HelpText
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

#Region "Cache"
	''' <summary>
	''' Holds one entry per successful load. The default backing store of a BlockingCollection is a
	''' queue, which Get relies on to take each item once while re-adding the unexpired ones.
	''' </summary>
	Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "HelpText"
#End Region

#Region "Properties"
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one entry has this ID, so duplicate IDs would report False.
            ' IDs are set from Date.Now.Ticks when Get loads a set.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property
#End Region


#Region "Methods"

    ''' <summary>
    ''' Instantiate the API
    ''' </summary>
	''' <param name="appDbCredentials">App database credentials</param>
    Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Get all the records for the Mapping table
    ''' Apply any cache before returning, sort and filter
    ''' </summary>
	Public Function [Get](Optional ScreenControlID As Integer? = Nothing) As CacheItem

        ' Starts as an empty item with no MasterData. It is replaced by a cached entry if the
        ' search below finds one, and otherwise it becomes the item that is loaded and cached.
        Dim cacheItem As New CacheItem(ScreenControlID)
        cacheItem.ProcName = "usp_GetHelpText"
        cacheItem.RootName = "HelpText"
        cacheItem.RootDisplayName = "HelpText"
        Dim function_name As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now

        Try
            ' first expire the outdated, no point in keeping them
            ' If present, then clear it
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                ' Count is read once before the loop, so each existing item is taken exactly once
                ' and is re-added only if it has not yet expired. With 3 items of which 1 has
                ' expired, the loop runs 3 times and leaves 2.
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            ' get all the cache sorted by descending expiry date, so the last expired cache is the first
            ' match that with the ScreenControlID, if any
            ' Note: this is why Screen:ScreenControlID is the only cahced value
            ' Otherwise we would need to find a number of cache items with key-values, and find the latest
            For Each ci As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' A max-rows entry holds truncated data, so it is reused only for the identical
                ' ScreenControlID. A request for a different ID keeps searching the older entries.
                If ci.IsMaxRows Then
                    ' we have a max rows info here. If it is a maxrows for the same ScreenControlID, then we are done,
                    ' otherwise we keep looking through the older cache items
                    If GH.ExactMatch(ci.ScreenControlID, ScreenControlID) Then
                        cacheItem = ci
                        Exit For
                    End If
                ElseIf Not ci.ScreenControlID.HasValue OrElse
                    GH.ExactMatch([ci].ScreenControlID, ScreenControlID) Then
                    ' previous cache load did not concern any ScreenControlID, so we safely assume this result-set cache contains what we need
                    ' OR this result set is with exactly the same ScreenControlID
                    cacheItem = ci
                    ' An entry loaded without a ScreenControlID is an untruncated full set, so it
                    ' can serve any request because ApplyLinq is given the requested ID
                    ' afterwards.
                    Exit For
                End If
            Next

            ' Cached entries are only added after MasterData is set, so Nothing here means the
            ' search found no usable entry.
            If cacheItem.MasterData Is Nothing Then 'If no data in cache or the Screen is different for cache from DB
                ' if we didn't find a master file, query the DB and add to cache
                cacheItem.CacheItemID = Date.Now.Ticks
                ' Timeout, expiry minutes and the row cap are looked up for this procedure on
                ' every load rather than being fixed.
                cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetHelpText)
                cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetHelpText)
                cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetHelpText)

                Dim conn As New Framework.Connection()
                Dim command As SqlCommand
                Dim adapt As New SqlDataAdapter()
                Dim dt As New DataTable()
                Dim function_id As Long = Date.Now.Ticks

                cacheItem.Parameters = cacheItem.SQLParameters

                Try
					RENNONOR.ShowDALHourGlass?.Invoke()

                    ' A failed open is turned into an exception so that the general Catch reports
                    ' it through Finalise.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    command = New SqlCommand() With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = cacheItem.QueryTimeout,
                       .CommandText = cacheItem.ProcName
                    }
                    command.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
                    adapt.SelectCommand = command

                    ' BeginLoadData suspends notifications and constraint checks while Fill adds
                    ' rows. EndLoadData restores them.
                    dt.BeginLoadData()
                    adapt.Fill(dt)
                    dt.EndLoadData()
                    'Always return dataset if Not set Maxrows for Site 
                    Dim rowscount = dt.Rows.Count
                    ' If MaxRows is Nothing, the comparison is not True in VB, so all rows are
                    ' kept. With 1200 rows and MaxRows 1000, IsMaxRows becomes True and only the
                    ' first 1000 rows are kept.
                    If rowscount > cacheItem.MaxRows Then
                        cacheItem.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(cacheItem.MaxRows.Value).CopyToDataTable()
                    End If
                    cacheItem.MasterData = dt
                    ' This line is reached only when Fill did not throw, so a failed load never
                    ' enters the cache list.
                    CacheItemList.Add(cacheItem)

                    cacheItem.Finalise(function_name, function_id, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    ' The position of the exception argument in Finalise separates SQL errors from
                    ' all other errors.
                    cacheItem.Finalise(function_name, function_id, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    cacheItem.Finalise(function_name, function_id, Nothing, ex, Nothing, False)
                Finally
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    adapt.Dispose()
                End Try

                ' A failed load is returned unfiltered and without the max-rows callback. The
                ' outer Finally still hides the hourglass.
                If Not cacheItem.Success Then
                    Return cacheItem
                End If
            End If

            If cacheItem.IsMaxRows Then
                ' Fires on every call that returns a truncated set, whether it was just loaded or
                ' came from the cache.
                RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
            End If
            ' The caller receives the result of ApplyLinq rather than the cached item itself.
            Return cacheItem.ApplyLinq(ScreenControlID)
        Finally
            ' Runs on every exit, including cache hits that never showed the hourglass.
            RENNONOR.HideDALHourGlass?.Invoke()
		End Try

    End Function

    ''' <summary>
    ''' Add/Edit to the key information tables
    ''' </summary>
	''' <returns>ProcResult object identifying newly added record ID, amond other procResult information</returns>
	Public Function Save(CaptionID As Integer?,
		FileRefID As Integer?,
		HelpText As String,
		HelpTextID As Integer?,
		IsActive As Boolean,
		VideoURL As String) As ProcResult

        Dim prms As New List(Of SqlParameter)
        Dim function_name As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now

        Try
            prms.Add(ParameterHelper.CreateParameter("CaptionID", SqlDbType.Int, ParameterDirection.Input, CaptionID))
            prms.Add(ParameterHelper.CreateParameter("FileRefID", SqlDbType.Int, ParameterDirection.Input, FileRefID))
            prms.Add(ParameterHelper.CreateParameter("HelpText", SqlDbType.VarChar, ParameterDirection.Input, HelpText))
            ' The only InputOutput parameter. It carries the given HelpTextID in, and the
            ' procedure's value for it is read back after execution.
            prms.Add(ParameterHelper.CreateParameter("HelpTextID", SqlDbType.Int, ParameterDirection.InputOutput, HelpTextID))
            prms.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
            prms.Add(ParameterHelper.CreateParameter("VideoURL", SqlDbType.VarChar, ParameterDirection.Input, VideoURL))

            Dim res As New ProcResult() With {
                .ProcName = "usp_SaveHelpText",
                .RootName = "HelpText",
                .Parameters = prms,
                .ProcType = Enums.ProcType.SAVE
            }

            ' Parameter building happens before this call and outside any Catch, so an exception
            ' there propagates to the caller. The outer Finally still hides the hourglass.
            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim conn As New Framework.Connection()
            Dim command As SqlCommand
            Dim function_id As Long = Date.Now.Ticks

            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If

                command = New SqlCommand() With {
                    .Connection = conn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveHelpText),
                    .CommandText = res.ProcName
                }
                command.Parameters.AddRange(prms.ToArray)

                command.ExecuteNonQuery()
                ' A DBNull output is treated as failure and handled by the general Catch, so
                ' ReturnValue is set only when the procedure supplied an ID.
                If command.Parameters("@HelpTextID").Value Is DBNull.Value Then Throw New Exception("No value was returned for HelpTextID")
                res.ReturnValue = command.Parameters("@HelpTextID").Value

                ' Only non-web callers record the web cache expiry for this procedure.
                If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveHelpText)

                res.Finalise(function_name, function_id, Nothing, Nothing, Nothing, False)

            Catch ex As SqlException
                res.Finalise(function_name, function_id, Nothing, Nothing, ex, False)
            Catch ex As Exception
                res.Finalise(function_name, function_id, Nothing, ex, Nothing, False)
            Finally
                ' Expiry runs whether or not the save succeeded, so the cache is cleared even
                ' after a failed or partial save.
                CacheExpiry.ExpireSaveRelatedCache()
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try

            ' This return is inside the outer Try, so the hourglass is hidden after the ProcResult
            ' is produced.
            Return res
		Finally
            RENNONOR.HideDALHourGlass?.Invoke()
		End Try

    End Function

    ''' <summary>
    ''' Deletes a record from the HelpText table
    ''' </summary>
	Public Function Delete(HelpTextID As Integer?) As ProcResult

        Dim prms As New List(Of SqlParameter)
        Dim function_name As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now

        Try
            ' Delete passes HelpTextID as a plain input. No output is read back, and the affected
            ' row count from ExecuteNonQuery is ignored.
            prms.Add(ParameterHelper.CreateParameter("HelpTextID", SqlDbType.Int, ParameterDirection.Input, HelpTextID))

            Dim res As New ProcResult() With {
                .ProcName = "usp_DeleteHelpText",
                .RootName = "HelpText",
                .Parameters = prms,
                .ProcType = Enums.ProcType.DELETE
            }

            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim conn As New Framework.Connection()
            Dim command As SqlCommand
            Dim function_id As Long = Date.Now.Ticks

            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If

                command = New SqlCommand() With {
                    .Connection = conn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_DeleteHelpText),
                    .CommandText = res.ProcName
                }
                command.Parameters.AddRange(prms.ToArray)

                command.ExecuteNonQuery()

                ' As in Save, only non-web callers record the web cache expiry, and only after the
                ' procedure ran without error.
                If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_DeleteHelpText)

                res.Finalise(function_name, function_id, Nothing, Nothing, Nothing, False)

            Catch ex As SqlException
                res.Finalise(function_name, function_id, Nothing, Nothing, ex, False)
            Catch ex As Exception
                res.Finalise(function_name, function_id, Nothing, ex, Nothing, False)
            Finally
                ' Runs after both success and failure, matching Save, so delete-related caches are
                ' always expired.
                CacheExpiry.ExpireDeleteRelatedCache()
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try

            ' Errors reach the caller only through the Finalise state of this ProcResult, not as
            ' exceptions.
            Return res
		Finally
            RENNONOR.HideDALHourGlass?.Invoke()
		End Try
    End Function
#End Region

End Class
End Namespace
