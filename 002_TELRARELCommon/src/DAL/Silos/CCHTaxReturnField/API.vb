' Runs the CCHTaxReturnField get, save and delete stored procedures against the database named in
' the supplied credentials, and keeps read results in memory. Get first drops expired entries,
' then reuses the freshest entry that fits the requested FragmentID, and opens a connection only
' when none fits. Save and Delete clear the shared cache in their Finally block, so this happens
' whether or not the procedure succeeded. Each method stamps RENNONOR.LastActivityDateTime and
' invokes the optional hour-glass hooks. Connection and SQL errors are caught and recorded through
' Finalise on the returned object rather than thrown.
Imports System.Data
Imports Microsoft.Data.SqlClient
Imports System.ComponentModel
Imports System.Collections.Concurrent
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.CCHTaxReturnField

    ''' <summary>
    ''' Loads, saves and deletes CCHTaxReturnField rows. Results of Get are kept in CacheItemList,
    ''' and Save and Delete empty the list held by RENNONOR.DataLayer.CCHTaxReturnField.
    ''' </summary>
    Public Class API

        ''' <summary>
        ''' Set once in the constructor and read each time a connection is opened.
        ''' </summary>
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

        ''' <summary>
        ''' Only results from successful queries are added here; Get removes and re-adds entries
        ''' during its expiry sweep, and the collection's thread-safe take and add allow that.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "CCHTaxReturnField"

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one entry carries this ID, so zero matches or duplicate
                ' IDs both give False.
                Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Get the CCHTaxReturnField
        ''' </summary>
        ''' <returns></returns>
        Public Function [Get](Optional FragmentID As Int32? = Nothing) As CacheItem

            ' Starts as an empty item for the requested fragment, and a cache hit below replaces
            ' it; MasterData still being Nothing afterwards is what triggers the database query.
            Dim si = New CacheItem(FragmentID)
            si.ProcName = "usp_GetCCHTaxReturnField"
            si.RootName = "CCHTaxReturnField"
            si.RootDisplayName = "CCHTaxReturnField"

            Dim conn As Framework.Connection = Nothing

            Dim err As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now
            Try
                ' 1. Remove expired cache items

                'Remove expired cache items
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    ' The loop runs for the count taken at the start, and each pass takes one
                    ' entry and puts it back only if it is unexpired. For example, with three
                    ' entries of which one has expired, two remain. If TryTake finds nothing, the
                    ' pass does nothing.
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next

                ' 2. Locate the best matching CacheItem
                ' Order by ExpiryDateTime descending so fresher caches are selected
                For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)

                    ' an isMaxRows cache matches, but exact matches preferred
                    If item.IsMaxRows Then
                        ' A max-rows entry holds only the first MaxRows rows, so it may lack rows
                        ' for another fragment; it is reused only when GeneralHelpers.ExactMatch
                        ' accepts it, and otherwise the search moves to the next entry.
                        If Not GeneralHelpers.ExactMatch(item.FragmentID, FragmentID) Then
                            ' only allow match if exact, otherwise drop through to re-query
                            Continue For
                        Else
                            si = item
                            Exit For
                        End If
                    End If

                    ' item / detail cache
                    If item.FragmentID Is Nothing OrElse GeneralHelpers.ExactMatch(item.FragmentID, FragmentID) Then

                        ' An entry queried without a FragmentID is taken for any request, because
                        ' ApplyLinq later filters its rows by the requested FragmentID; since
                        ' entries are visited freshest first, the first fit wins.
                        si = item
                        Exit For
                    End If
                Next

                ' 3. If no suitable cache match found, query the dB
                If si.MasterData Is Nothing Then

                    ' The tick count at query time becomes the entry's ID, which CacheExists looks
                    ' up.
                    si.CacheItemID = DateTime.Now.Ticks

                    ' query db
                    si.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetCCHTaxReturnField)
                    si.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetCCHTaxReturnField)
                    ' Timeout, expiry and row limit are all read from per-procedure settings keyed
                    ' by the same enum value.
                    si.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetCCHTaxReturnField)
                    conn = New Framework.Connection

                    Dim cmd As SqlCommand
                    Dim da = New SqlDataAdapter
                    Dim dt = New DataTable
                    ' Passed to Finalise so it can measure the call from this point.
                    Dim startTicks As Long = DateTime.Now.Ticks

                    ' build the params collection
                    si.Parameters = si.SQLParameters

                    Try

                        ' show hour-glass
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        ' OpenConn reports failure by returning False, and its ConnectionError
                        ' message is then thrown and caught below.
                        If conn.OpenConn(_appDbCredentials.Server,
                                         _appDbCredentials.Database,
                                         _appDbCredentials.UserName,
                                         _appDbCredentials.Password) Then

                            cmd = New SqlCommand With {.Connection = conn.Conn}
                            cmd.CommandType = CommandType.StoredProcedure
                            cmd.CommandTimeout = si.QueryTimeout
                            cmd.CommandText = si.ProcName
                            ' SQLParameters builds a new list on each read, so these parameter
                            ' objects are not the ones stored in si.Parameters.
                            cmd.Parameters.AddRange(si.SQLParameters.ToArray)
                            da.SelectCommand = cmd
                            ' BeginLoadData turns off notifications, index maintenance and
                            ' constraints while Fill loads rows, and EndLoadData turns them back
                            ' on.
                            dt.BeginLoadData()
                            da.Fill(dt)
                            dt.EndLoadData()

                            ' are there more data rows than max rows?
                            If dt.Rows.Count > si.MaxRows Then
                                si.IsMaxRows = True
                                ' For example, with MaxRows 500 and 620 rows returned, the flag is
                                ' set and only the first 500 rows are kept and cached.
                                dt = dt.AsEnumerable.Take(si.MaxRows).CopyToDataTable
                            End If

                            ' assign data into cache item
                            si.MasterData = dt

                            ' add cache item to list
                            CacheItemList.Add(si)

                            ' complete cache item
                            si.Finalise(err, startTicks, Nothing, Nothing, Nothing, False)

                        Else
                            ' Thrown so that a connection failure goes through the same catch and
                            ' Finalise path as any other error.
                            Throw New Exception(conn.ConnectionError)
                        End If

                    Catch ex As SqlException
                        ' SqlException is caught before the general Exception and goes into its
                        ' own Finalise argument.
                        si.Finalise(err, startTicks, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        si.Finalise(err, startTicks, Nothing, ex, Nothing, False)
                    Finally
                        If conn IsNot Nothing Then
                            conn.CloseConn()
                        End If
                        conn.Dispose()
                        ' The filled DataTable is not disposed, because it now lives in the cache.
                        da.Dispose()
                    End Try

                    If Not si.Success Then
                        ' A failed query returns the unfiltered item and was never added to the
                        ' list, so the next Get queries again.
                        Return si
                    End If

                End If

                ' IsMaxRows may come from a fresh query or from a reused entry, so the banner is
                ' shown on cache hits too.
                If si.IsMaxRows Then
                    ' show IsMaxRows banner
                    RENNONOR.HandleDALIsMaxRows?.Invoke(si)
                End If

                ' apply parameters & return
                Return si.ApplyLinq(FragmentID)

            Finally
                ' This runs even on a cache hit, where the show hook was never invoked.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function


        ''' <summary>
        ''' The procedure is expected to write the record's ID back through TaxReturnFieldID.
        ''' </summary>
        Public Function Save(FieldName As String,
                             TaxReturnFieldID As Int32?,
                             TaxReturnWorksheetSectionID As Int32?) As Framework.ProcResult

            Dim params As New List(Of SqlParameter)
            Dim err As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now
            Try

                ' prepare params
                params.Add(Helpers.ParameterHelper.CreateParameter("FieldName", SqlDbType.VarChar, ParameterDirection.Input, FieldName))
                ' InputOutput lets the procedure's value be read back after execution, under the
                ' name @TaxReturnFieldID.
                params.Add(Helpers.ParameterHelper.CreateParameter("TaxReturnFieldID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnFieldID))
                params.Add(Helpers.ParameterHelper.CreateParameter("TaxReturnWorksheetSectionID", SqlDbType.Int, ParameterDirection.Input, TaxReturnWorksheetSectionID))

                ' prepare ProcResult
                Dim pr = New Framework.ProcResult With {.ProcName = "usp_SaveCCHTaxReturnField",
                                                       .RootName = "CCHTaxReturnField",
                                                       .Parameters = params,
                                                       .ProcType = Constants.Enums.ProcType.SAVE}

                ' show hour-glass
                RENNONOR.ShowDALHourGlass?.Invoke()

                ' The connection is created inside the outer Try, so the hide hook still runs if
                ' it fails.
                Dim conn As New Framework.Connection
                Dim cmd As SqlCommand
                Dim startTicks As Long = DateTime.Now.Ticks

                Try
                    ' call db
                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then

                        cmd = New SqlCommand With {.Connection = conn.Conn}
                        cmd.CommandType = CommandType.StoredProcedure
                        cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveCCHTaxReturnField)
                        cmd.CommandText = pr.ProcName
                        cmd.Parameters.AddRange(params.ToArray)
                        cmd.ExecuteNonQuery()

                        ' A null output means the save produced no ID, so it is treated as a
                        ' failure even though the command did not raise an error.
                        If cmd.Parameters("@TaxReturnFieldID").Value Is DBNull.Value Then
                            Throw New Exception("No value was returned for TaxReturnFieldID")
                        End If

                        ' The caller gets the new or existing ID through ReturnValue.
                        pr.ReturnValue = cmd.Parameters("@TaxReturnFieldID").Value

                        pr.Finalise(err, startTicks, Nothing, Nothing, Nothing, False)
                    Else
                        ' Thrown so that a connection failure ends up in the general catch and its
                        ' Finalise call.
                        Throw New Exception(conn.ConnectionError)
                    End If
                Catch ex As SqlException
                    pr.Finalise(err, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    pr.Finalise(err, startTicks, Nothing, ex, Nothing, False)
                Finally
                    ' expire affected cache items
                    CacheExpiry.ExpireSaveRelatedCache()
                    If (conn IsNot Nothing) Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                End Try

                ' The ProcResult is returned whether the save succeeded or not, so callers must
                ' check it.
                Return pr
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Only the ID is sent to the procedure; no other fields are passed.
        ''' </summary>
        Public Function Delete(TaxReturnFieldID As Int32?) As Framework.ProcResult

            Dim params As New List(Of SqlParameter)
            Dim err As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now
            Try

                ' prepare params
                params.Add(Helpers.ParameterHelper.CreateParameter("TaxReturnFieldID", SqlDbType.Int, ParameterDirection.Input, TaxReturnFieldID))

                ' prepare ProcResult
                Dim pr = New Framework.ProcResult With {.ProcName = "usp_DeleteCCHTaxReturnField",
                                                       .RootName = "CCHTaxReturnField",
                                                       .Parameters = params,
                                                       .ProcType = Constants.Enums.ProcType.DELETE}


                ' show hour-glass
                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As New Framework.Connection
                Dim cmd As SqlCommand
                Dim startTicks As Long = DateTime.Now.Ticks

                Try
                    ' call db
                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then

                        cmd = New SqlCommand With {.Connection = conn.Conn}
                        cmd.CommandType = CommandType.StoredProcedure
                        cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteCCHTaxReturnField)
                        cmd.CommandText = pr.ProcName
                        cmd.Parameters.AddRange(params.ToArray)
                        ' Success depends only on the call completing without an exception, and
                        ' the affected row count is not inspected.
                        cmd.ExecuteNonQuery()

                        pr.Finalise(err, startTicks, Nothing, Nothing, Nothing, False)
                    Else
                        Throw New Exception(conn.ConnectionError)
                    End If
                Catch ex As SqlException
                    pr.Finalise(err, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    pr.Finalise(err, startTicks, Nothing, ex, Nothing, False)
                Finally
                    ' expire affected cache items
                    CacheExpiry.ExpireDeleteRelatedCache()
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                End Try

                ' As with Save, errors come back inside the ProcResult and are not thrown.
                Return pr
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

End Namespace
