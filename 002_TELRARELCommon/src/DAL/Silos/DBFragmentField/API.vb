' Reads and saves DBFragmentField rows through two stored procedures, and keeps read results in an
' in-memory list of CacheItem entries. Get first drops expired entries, then looks for a cached
' entry whose filters cover the request. Only on a miss does it run the proc, cut oversized
' results and store them; either way it returns a filtered copy built by CacheItem.ApplyLinq. Save
' runs the save proc, reads back the ID, then clears the whole cache through CacheExpiry so later
' reads go back to the database. Both methods wrap their work in the RENNONOR hourglass callbacks
' and record the outcome through Finalise.
#Region "Usings"

Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data

#End Region

Namespace DAL.Silos.DBFragmentField

    Public Class API

#Region "Properties"

        ''' <summary>
        ''' Connection details used to open a new connection on every proc call; set once in the
        ''' constructor.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Shared by Get, which evicts, reads and adds entries, and CacheExpiry, which clears it;
        ''' as a BlockingCollection it supports TryTake and Add from several threads.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)()

        Friend Property CacheName As String = "DBFragmentField"

#End Region

#Region "Cache"

        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' True only when exactly one entry has this ID, so a duplicate ID gives False just
                ' as a missing one does. IDs come from DateTime.Now.Ticks in Get.
                Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
            End Get
        End Property

#End Region

#Region "Constructor"

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region "Proc methods"

        ''' <summary>
        ''' An argument left as Nothing means no filter on that column. A failed read is returned
        ''' unfiltered with Success false; a successful one returns a new item from ApplyLinq, never
        ''' the cached entry itself.
        ''' </summary>
        Public Function [Get](Optional ByVal FragmentFieldID As Int32? = Nothing, Optional ByVal FragmentID As Int32? = Nothing, Optional ByVal ScreenControlID As Int32? = Nothing) As CacheItem
            Dim cacheItem As New CacheItem(FragmentFieldID, FragmentID, ScreenControlID) With {
                .ProcName = "usp_GetDBFragmentField",
                .RootName = "DBFragmentField",
                .RootDisplayName = "DBFragmentField"}

            Dim caller As String = Nothing

            ' Stamped before any cache work, so pure cache hits also count as activity.
            RENNONOR.LastActivityDateTime = DateTime.Now

            ' The outer Finally hides the hourglass on every exit, including cache hits and early
            ' failure returns where it was never shown.
            Try

                'Remove expired cache entries
                For n = 1 To Me.CacheItemList.Count
                    ' Each pass takes one entry and puts it back only if it has not expired. The
                    ' default backing store is a FIFO queue, so looping Count times visits each
                    ' entry once and drops the expired ones.
                    Dim taken As CacheItem = Nothing
                    If Me.CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then Me.CacheItemList.Add(taken)
                Next

                'Attempt to obtain from the cache
                For Each cachedItem In Me.CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

                    ' Entries are scanned latest expiry first, so the newest match wins. IsMaxRows
                    ' entries hold truncated data, so they are reused only when all three filters
                    ' equal the request's; ApplyLinq could not bring back rows that were cut off.
                    If cachedItem.IsMaxRows Then
                        If Not GeneralHelpers.ExactMatch(cachedItem.FragmentFieldID, FragmentFieldID) OrElse Not GeneralHelpers.ExactMatch(cachedItem.FragmentID, FragmentID) OrElse Not GeneralHelpers.ExactMatch(cachedItem.ScreenControlID, ScreenControlID) Then
                            Continue For
                        Else
                            cacheItem = cachedItem
                            Exit For
                        End If
                    End If

                    ' For complete entries, a filter the entry was cached with must match the
                    ' request, while a Nothing filter means the entry holds every value of that
                    ' column. Example: an entry cached with FragmentID 5 and no other filter
                    ' serves a request for FragmentID 5 and ScreenControlID 9, and ApplyLinq
                    ' narrows it to ScreenControlID 9. The same entry is skipped for FragmentID 6.
                    If Not cachedItem.FragmentFieldID Is Nothing AndAlso Not GeneralHelpers.ExactMatch(cachedItem.FragmentFieldID, FragmentFieldID) Then
                        Continue For
                    End If
                    If Not cachedItem.FragmentID Is Nothing AndAlso Not GeneralHelpers.ExactMatch(cachedItem.FragmentID, FragmentID) Then
                        Continue For
                    End If
                    If Not cachedItem.ScreenControlID Is Nothing AndAlso Not GeneralHelpers.ExactMatch(cachedItem.ScreenControlID, ScreenControlID) Then
                        Continue For
                    End If

                    cacheItem = cachedItem
                    Exit For

                Next

                'Execute the proc if the object wasn't cached
                If cacheItem.MasterData Is Nothing Then

                    'Execute the proc and add it to the cache 
                    cacheItem.CacheItemID = DateTime.Now.Ticks
                    ' Timeout, expiry and row cap come from per-proc settings, looked up on each
                    ' miss.
                    cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetDBFragmentField) 'usp_GetDBFragmentField
                    cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetDBFragmentField) 'usp_GetDBFragmentField
                    cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetDBFragmentField) 'usp_GetDBFragmentField

                    Dim dalConnection As New Framework.Connection
                    Dim cmd As SqlClient.SqlCommand

                    Dim dataAdapter As New SqlClient.SqlDataAdapter()
                    Dim dataTable As New DataTable()

                    Dim procStart As Long = DateTime.Now.Ticks
                    ' SQLParameters builds new SqlParameter objects on each read, so the set kept
                    ' in Parameters and the set added to cmd below are distinct. A SqlParameter
                    ' cannot belong to two command collections at once.
                    cacheItem.Parameters = cacheItem.SQLParameters

                    Try

                        If Not RENNONOR.ShowDALHourGlass Is Nothing Then
                            RENNONOR.ShowDALHourGlass.Invoke()
                        End If

                        ' A failed open becomes an exception, so it reaches the generic Catch and
                        ' Finalise like any other error.
                        If Not dalConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(dalConnection.ConnectionError)
                        Else

                            cmd = New SqlClient.SqlCommand() With {.Connection = dalConnection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheItem.QueryTimeout, .CommandText = cacheItem.ProcName}

                            cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray())

                            dataAdapter.SelectCommand = cmd
                            dataTable.BeginLoadData()
                            dataAdapter.Fill(dataTable)
                            dataTable.EndLoadData()

                            ' MaxRows is nullable; when it is Nothing the comparison is not True
                            ' and no truncation happens. Example: with MaxRows 500 and 620 rows
                            ' returned, the first 500 are kept and IsMaxRows is set.
                            If dataTable.Rows.Count > cacheItem.MaxRows Then
                                cacheItem.IsMaxRows = True
                                dataTable = dataTable.AsEnumerable().Take(cacheItem.MaxRows.Value).CopyToDataTable()
                            End If

                            cacheItem.MasterData = dataTable
                            ' Only a successful fill reaches the cache; failed queries are never
                            ' stored.
                            Me.CacheItemList.Add(cacheItem)
                            cacheItem.Finalise(caller, procStart, Nothing, Nothing, Nothing, False)

                        End If

                    Catch ex As SqlClient.SqlException
                        ' SQL errors and other errors go into separate Finalise arguments.
                        cacheItem.Finalise(caller, procStart, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        cacheItem.Finalise(caller, procStart, Nothing, ex, Nothing, False)
                    Finally
                        If Not dalConnection Is Nothing Then
                            dalConnection.CloseConn()
                        End If
                        dalConnection.Dispose()
                        dataAdapter.Dispose()
                    End Try

                    ' A failed read returns here, before filtering and before the max-rows
                    ' callback.
                    If Not cacheItem.Success Then
                        Return cacheItem
                    End If

                End If

                ' The max-rows callback fires for truncated results whether they are fresh or
                ' cached.
                If cacheItem.IsMaxRows Then
                    If Not RENNONOR.HandleDALIsMaxRows Is Nothing Then
                        RENNONOR.HandleDALIsMaxRows.Invoke(cacheItem)
                    End If
                End If

                ' Filtering works on a copy, so callers cannot change the cached DataTable.
                Return cacheItem.ApplyLinq(FragmentFieldID, FragmentID, ScreenControlID)

            Finally
                If Not RENNONOR.HideDALHourGlass Is Nothing Then
                    RENNONOR.HideDALHourGlass.Invoke()
                End If
            End Try

        End Function

        ''' <summary>
        ''' FragmentFieldID is sent as InputOutput, and the proc's value for it is returned as
        ''' ReturnValue; a DBNull there is treated as a failure.
        ''' </summary>
        Public Function Save(ByVal BusinessLogicText As String, ByVal FragmentFieldID As Int32?, ByVal IsComplete As Boolean, ByVal ScreenControlID As Int32?, ByVal SortOrder As Int32?) As TELRAREL.Common.DAL.Framework.ProcResult

            Dim params As New List(Of SqlClient.SqlParameter)

            Dim caller As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                params.Add(ParameterHelper.CreateParameter("BusinessLogicText", SqlDbType.VarChar, ParameterDirection.Input, BusinessLogicText))
                params.Add(ParameterHelper.CreateParameter("FragmentFieldID", SqlDbType.Int, ParameterDirection.InputOutput, FragmentFieldID))
                params.Add(ParameterHelper.CreateParameter("IsComplete", SqlDbType.Bit, ParameterDirection.Input, IsComplete))
                params.Add(ParameterHelper.CreateParameter("ScreenControlID", SqlDbType.Int, ParameterDirection.Input, ScreenControlID))
                params.Add(ParameterHelper.CreateParameter("SortOrder", SqlDbType.Int, ParameterDirection.Input, SortOrder))

                Dim procResult As New Framework.ProcResult() With {.ProcName = "usp_SaveDBFragmentField", .RootName = "DBFragmentField", .Parameters = params, .ProcType = Constants.Enums.ProcType.SAVE}

                ' The outer Finally hides the hourglass on every exit.
                If Not RENNONOR.ShowDALHourGlass Is Nothing Then
                    RENNONOR.ShowDALHourGlass.Invoke()
                End If

                Dim dalConnection As New Framework.Connection

                Dim procStart As Long = DateTime.Now.Ticks

                Dim cmd As SqlClient.SqlCommand

                Try

                    If Not dalConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(dalConnection.ConnectionError)
                    Else

                        cmd = New SqlClient.SqlCommand() With {
                            .Connection = dalConnection.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveDBFragmentField), 'usp_SaveDBFragmentField
                            .CommandText = procResult.ProcName
                        }

                        cmd.Parameters.AddRange(params.ToArray())

                        cmd.ExecuteNonQuery()

                        ' Looked up by its "@" name; the proc has to put the saved row's ID back
                        ' into this parameter, or the save is reported as failed.
                        If cmd.Parameters("@FragmentFieldID").Value Is DBNull.Value Then
                            Throw New Exception("No value was returned for FragmentFieldID")
                        End If

                        procResult.ReturnValue = CType(cmd.Parameters("@FragmentFieldID").Value, Int32?)

                        procResult.Finalise(caller, procStart, Nothing, Nothing, Nothing, False)

                    End If

                Catch ex As SqlClient.SqlException
                    procResult.Finalise(caller, procStart, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    procResult.Finalise(caller, procStart, Nothing, ex, Nothing, False)
                Finally
                    ' Runs whether or not the save succeeded, clearing every cached read so the
                    ' next Get queries the database again.
                    CacheExpiry.ExpireSaveRelatedCache()
                    If Not dalConnection Is Nothing Then
                        dalConnection.CloseConn()
                    End If
                    dalConnection.Dispose()
                End Try

                Return procResult

            Finally
                If Not RENNONOR.HideDALHourGlass Is Nothing Then
                    RENNONOR.HideDALHourGlass.Invoke()
                End If
            End Try

        End Function

#End Region

    End Class

End Namespace
