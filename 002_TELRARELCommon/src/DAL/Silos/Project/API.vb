' Reads, saves and deletes project records through stored procedures, and keeps the results of
' reads in an in-memory cache. Get first drops expired cache entries, then looks for a match on
' ProjectID, and only queries the database on a miss, caching each successful result. Save and
' Delete run their procedures and then, in their Finally blocks, call CacheExpiry routines that
' expire related cached data. Every call opens a connection using the credentials given to the
' constructor, updates RENNONOR.LastActivityDateTime and invokes the optional show/hide hourglass
' callbacks. Database errors are caught and recorded on the returned object through Finalise
' instead of propagating.
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.Project
Public Class API

    ''' <summary>
    ''' Used by every OpenConn call in this class. Get, Save and Delete all connect with these same
    ''' values.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Cache of earlier Get results. Get's expiry sweep removes items with TryTake and puts them
    ''' back with Add, so the collection is also reordered on each call.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Project"

    ''' <summary>
    ''' Default property, so api(id) can be used. It is True only when exactly one cached item has
    ''' this CacheItemID. No match, or two items sharing an ID, both give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Function [Get] _
           (Optional ByVal ProjectID As System.Nullable(Of Integer) = Nothing _
           ) As CacheItem

        Dim ci As New CacheItem(ProjectID)
        With ci
            .ProcName = "usp_GetProject"
            .RootName = "Project"
            .RootDisplayName = "Project"
        End With
        Dim SQL As String = Nothing


        RENNONOR.LastActivityDateTime = DateTime.Now
        Try


            'Wipe out anything past its use-by date
            For n = 1 To CacheItemList.Count
                ' The loop bound is read once before the loop starts, so each item present at that
                ' moment is taken exactly once. Unexpired items are added back and expired ones
                ' are simply not re-added. If another thread empties the collection first, TryTake
                ' fails and nothing is re-added.
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            'Get the most recent one that matched the params
            Dim MostRecent = From item In CacheItemList Order By item.ExpiryDateTime Descending

            ' Items are visited newest expiry first. Both branches take the first item whose
            ' ProjectID matches exactly, so the latest-expiring match wins whether or not it was
            ' truncated.
            For Each c In MostRecent
                If c.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(c.ProjectID, ProjectID) Then
                        'found one but has maxrows, so use it
                        ci = c
                        Exit For
                    End If
                Else
                    If GeneralHelpers.ExactMatch(c.ProjectID, ProjectID) Then
                        'found one without maxrows so no point in looking further
                        ci = c
                        Exit For
                    End If
                End If
            Next

            If ci.MasterData Is Nothing Then
                'at this point we are looking for something, either there wasn't
                'anything in the cache or the stuff in the cache was missing rows
                '(too few rows for the current situation)

                'generate a cacheItemId for the new item which wasn't in the cache.
                ci.CacheItemID = Date.Now.Ticks
                ' Timeout, expiry minutes and row cap are read per procedure, so usp_GetProject
                ' can be tuned without touching this code.
                ci.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetProject)
                ci.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetProject)
                ci.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetProject)

                'get a database connection
                Dim conn As New Framework.Connection

                Dim cmd As SqlCommand
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable

                'initialise start time
                Dim StartTime As Long = Date.Now.Ticks

                ' Parameters keeps a copy of the procedure's parameter list, taken from
                ' SQLParameters, on the cache item.
                ci.Parameters = ci.SQLParameters


                Try
                    ' The hourglass is only shown on a cache miss. It is still hidden in the outer
                    ' Finally on every path, including cache hits.
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    'Open the db
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        'didn;t work, raise an error
                        Throw New Exception(conn.ConnectionError)
                    End If

                    'set up the command object
                    cmd = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = System.Data.CommandType.StoredProcedure,
                        .CommandTimeout = ci.QueryTimeout,
                        .CommandText = ci.ProcName}
                    cmd.Parameters.AddRange(ci.SQLParameters.ToArray())

                    'bind the command to the adapter and run it, filling the datatable
                    da.SelectCommand = cmd
                    ' BeginLoadData suspends notifications, index upkeep and constraints while
                    ' Fill loads rows, and EndLoadData turns them back on.
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    Dim rowCount As Integer = dt.Rows.Count
                    ' Example: with MaxRows 500 and 620 rows returned, IsMaxRows becomes True and
                    ' only the first 500 rows are kept. If MaxRows is Nothing, the comparison
                    ' gives Nothing, which If treats as False, so no rows are cut.
                    If rowCount > ci.MaxRows Then
                        ci.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(ci.MaxRows.Value).CopyToDataTable
                    End If

                    ci.MasterData = dt
                    ' Items are added only after a successful fill. A failed query never enters
                    ' the cache, so the next call will query again.
                    CacheItemList.Add(ci)

                    'close off the cacheitem
                    ci.Finalise(SQL, StartTime)
                Catch sql_ex As Microsoft.Data.SqlClient.SqlException
                    'terminal error...
                    'log it in the cache
                    ci.Finalise(SQL, StartTime,, , sql_ex)

                Catch Ex As Exception
                    'terminal error...
                    'log it in the cache
                    ci.Finalise(SQL, StartTime, , Ex)
                Finally
                    ' conn is always created above, so CloseConn and Dispose both run on success
                    ' and on failure.
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    da.Dispose()
                End Try
                ' On failure Get returns early, so the max-rows callback is skipped. The outer
                ' Finally still hides the hourglass.
                If Not ci.Success Then
                    Return ci
                End If

            End If

            ' Runs for cache hits too, so a truncated cached item raises the callback every time
            ' it is returned.
            If ci.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(ci)
            End If


            Return ci
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' Sends all project fields to usp_SaveProject. The ProjectID the procedure sends back is
    ''' returned in ReturnValue of the ProcResult.
    ''' </summary>
    Public Function Save( _
    ByVal CCHFormID As System.Nullable(Of Integer), _
    ByVal FilingMethodID As System.Nullable(Of Integer), _
    ByVal FormQty As System.Nullable(Of Integer), _
    ByVal ParentProjectID As System.Nullable(Of Integer), _
    ByVal ProjectComplexityID As System.Nullable(Of Integer), _
    ByVal ProjectID As System.Nullable(Of Integer), _
    ByVal ProjectName As String, _
    ByVal ProjectTypeID As System.Nullable(Of Integer), _
    ByVal TaxYearFrom As System.Nullable(Of Integer), _
    ByVal TaxYearTo As System.Nullable(Of Integer), _
    ByVal ProjectComplexityNotes As String, _
    ByVal ClientID As System.Nullable(Of Integer), _
    ByVal IsUrgent As Boolean, _
    ByVal Notes As String, _
    ByVal LegacyProjectID As System.Nullable(Of Integer) _
    ) As ProcResult
        'get the parameters
        Dim params As New List(Of SqlParameter)
        Dim SQL As String = Nothing

        RENNONOR.LastActivityDateTime = DateTime.Now
        Try

            params.add(parameterHelper.createparameter("CCHFormID", SqlDbType.Int, ParameterDirection.Input, CCHFormID))
            params.add(parameterHelper.createparameter("FilingMethodID", SqlDbType.Int, ParameterDirection.Input, FilingMethodID))
            params.add(parameterHelper.createparameter("FormQty", SqlDbType.Int, ParameterDirection.Input, FormQty))
            params.add(parameterHelper.createparameter("ParentProjectID", SqlDbType.Int, ParameterDirection.Input, ParentProjectID))
            params.add(parameterHelper.createparameter("ProjectComplexityID", SqlDbType.Int, ParameterDirection.Input, ProjectComplexityID))
            ' This is the only InputOutput parameter, because the procedure writes the saved
            ' record's ID back into it. It is read back after ExecuteNonQuery.
            params.add(parameterHelper.createparameter("ProjectID", SqlDbType.Int, ParameterDirection.InputOutput, ProjectID))
            params.add(parameterHelper.createparameter("ProjectName", SqlDbType.VarChar, ParameterDirection.Input, ProjectName))
            params.add(parameterHelper.createparameter("ProjectTypeID", SqlDbType.Int, ParameterDirection.Input, ProjectTypeID))
            params.add(parameterHelper.createparameter("TaxYearFrom", SqlDbType.Int, ParameterDirection.Input, TaxYearFrom))
            params.add(parameterHelper.createparameter("TaxYearTo", SqlDbType.Int, ParameterDirection.Input, TaxYearTo))
            params.add(parameterHelper.createparameter("ProjectComplexityNotes", SqlDbType.VarChar, ParameterDirection.Input, ProjectComplexityNotes))
            params.add(parameterHelper.createparameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
            params.add(parameterHelper.createparameter("IsUrgent", SqlDbType.Bit, ParameterDirection.Input, IsUrgent))
            params.add(parameterHelper.createparameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
            params.add(parameterHelper.createparameter("LegacyProjectID", SqlDbType.Int, ParameterDirection.Input, LegacyProjectID))

            Dim result As New ProcResult
            With result
                .ProcName = "usp_SaveProject"
                .RootName = "Project"
                .Parameters = params
                .ProcType = Enums.ProcType.SAVE
            End With


            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim conn As New Framework.Connection
            Dim cmd As SqlCommand
            Dim StartTime As Long = Date.Now.Ticks
            Try


                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    'didn;t work, raise an error
                    Throw New Exception(conn.ConnectionError)
                End If
                cmd = New SqlCommand With {
                    .Connection = conn.Conn,
                    .CommandType = System.Data.CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveProject),
                    .CommandText = result.ProcName}

                cmd.Parameters.AddRange(params.ToArray())
                cmd.ExecuteNonQuery()
                ' A DBNull output is treated as a failure. The thrown exception goes to the
                ' general Catch below and is recorded through Finalise.
                If cmd.Parameters("@ProjectID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for ProjectID")
                End If
                result.ReturnValue = CType(cmd.Parameters("@ProjectID").Value, Integer?)
                ' Only non-web callers record a save in DBWebCacheExpiry. The web path skips this
                ' step.
                If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveProject)
                result.Finalise(SQL, StartTime)

            Catch sql_ex As Microsoft.Data.SqlClient.SqlException
                'terminal error...
                'log it in the cache
                result.Finalise(SQL, StartTime,, , sql_ex)
            Catch ex As Exception
                'terminal error...
                'log it in the cache
                result.Finalise(SQL, StartTime, , ex)
            Finally
                ' Runs in Finally, so related cache entries are expired after a failed save as
                ' well as a successful one.
                CacheExpiry.ExpireSaveRelatedCache()

                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try

            Return result

        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' Sends only ProjectID to usp_DeleteProject. Like Save, errors come back on the ProcResult
    ''' instead of being thrown.
    ''' </summary>
    Public Function Delete _
           (ByVal ProjectID As System.Nullable(Of Integer), _
           Optional ByVal ClientID As System.Nullable(Of Integer) = Nothing _
           ) As ProcResult
        'get the parameters
        Dim params As New List(Of SqlParameter)
        Dim SQL As String = Nothing


        RENNONOR.LastActivityDateTime = DateTime.Now
        Try

            params.add(parameterHelper.createparameter("ProjectID", SqlDbType.Int, ParameterDirection.Input, ProjectID))
            Dim result As New ProcResult
            With result
                .ProcName = "usp_DeleteProject"
                .RootName = "Project"
                .Parameters = params
                .ProcType = Enums.ProcType.DELETE
            End With

            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim conn As New Framework.Connection
            Dim StartTime As Long = Date.Now.Ticks
            Try


                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    'didn;t work, raise an error
                    Throw New Exception(conn.ConnectionError)
                End If
                Dim cmd As New SqlCommand With {
                    .Connection = conn.Conn,
                    .CommandType = System.Data.CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_DeleteProject),
                    .CommandText = result.ProcName}

                cmd.Parameters.AddRange(params.ToArray())
                cmd.ExecuteNonQuery()
                ' As in Save, only non-web callers record this delete in DBWebCacheExpiry.
                If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_DeleteProject)
                result.Finalise(SQL, StartTime)

            Catch sql_ex As Microsoft.Data.SqlClient.SqlException
                'terminal error...
                'log it in the cache
                result.Finalise(SQL, StartTime,, , sql_ex)
            Catch ex As Exception
                'terminal error...
                'log it in the cache
                result.Finalise(SQL, StartTime, , ex)
            Finally
                ' Related cache is expired whether or not the delete succeeded, because this is
                ' inside Finally.
                CacheExpiry.ExpireDeleteRelatedCache()

                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try
            Return result
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function


End Class
End Namespace
