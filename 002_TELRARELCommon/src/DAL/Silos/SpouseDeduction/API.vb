' Serves SpouseDeduction data from the usp_GetSpouseDeduction stored procedure through an
' in-memory cache kept per API instance. Each Get call refuses anonymous callers under row
' security, resolves the user name, removes expired items and then searches the cache. The
' database is read only on a cache miss, and the result is trimmed to the configured maximum and
' cached. Successful calls return a copy filtered by ApplyLinq, never the cached item directly.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.SpouseDeduction
    Public Class API
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials    'Specific to this DB (most likely the same as RENNONOR.DataLayer.AppDBCredentials)
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "SpouseDeduction"

        ''' <summary>
        ''' Counts matches, so an ID present twice or not at all returns False. IDs come from the
        ''' fetch time in ticks.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get](Optional SpouseDeductionID As Nullable(Of Integer) = Nothing, Optional WebUID As Nullable(Of Integer) = Nothing) As CacheItem

            Dim obj As New CacheItem(SpouseDeductionID)
            obj.ProcName = "usp_GetSpouseDeduction"
            obj.RootName = "SpouseDeduction"
            obj.RootDisplayName = "SpouseDeduction"

            ' Remains Nothing for calls without a WebUID.
            Dim userName As String = Nothing
            RENNONOR.LastActivityDateTime = Date.Now
            Try

                'Row level permission handling
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    obj.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return obj
                End If

                'Track the current user for logging and row level security
                If WebUID.HasValue Then
                    Dim userResult = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not userResult.Success Then
                        ' The lookup's error message is passed to Finalise, and the item is
                        ' returned without touching the cache.
                        obj.Finalise(userName, Nothing, userResult.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return obj
                    End If
                    userName = userResult.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If

                ' Each item is taken once and re-added only while its expiry is still in the
                ' future, so expired data is discarded before the search below.
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next

                Dim cItem As CacheItem
                ' Searches items with the latest expiry first. Truncated items match only the same
                ' ID. An untruncated item loaded with no ID contains the full table and can answer
                ' any request, since ApplyLinq narrows it later.
                For Each cItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    If cItem.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(cItem.SpouseDeductionID, SpouseDeductionID) Then
                            obj = cItem
                            Exit For
                        End If
                    Else
                        If Not cItem.SpouseDeductionID.HasValue OrElse GeneralHelpers.ExactMatch(cItem.SpouseDeductionID, SpouseDeductionID) Then
                            obj = cItem
                            Exit For
                        End If
                    End If
                Next

                'Get data from DB if we do not have it in cache (i.e. MasterData is empty)
                If obj.MasterData Is Nothing Then
                    obj.CacheItemID = DateTime.Now.Ticks
                    ' Timeout, expiry and row limit are looked up per procedure on each database
                    ' read.
                    obj.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSpouseDeduction)
                    obj.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSpouseDeduction)
                    obj.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSpouseDeduction)

                    Dim connection As New Framework.Connection
                    Dim command As SqlCommand
                    Dim adaptor As New SqlDataAdapter
                    Dim table As New DataTable
                    Dim tick As Long = DateTime.Now.Ticks
                    obj.Parameters = obj.SQLParameters
                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()
                        If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(connection.ConnectionError)
                        End If
                        command = New SqlCommand() With {
                                .Connection = connection.Conn,
                                .CommandType = CommandType.StoredProcedure,
                                .CommandTimeout = obj.QueryTimeout,
                                .CommandText = obj.ProcName
                            }
                        command.Parameters.AddRange(obj.SQLParameters.ToArray)
                        adaptor.SelectCommand = command

                        table.BeginLoadData()
                        adaptor.Fill(table)
                        table.EndLoadData()

                        Dim rows As Integer = table.Rows.Count
                        'Handle data that has too many rows
                        If rows > obj.MaxRows Then
                            obj.IsMaxRows = True
                            table = table.AsEnumerable().Take(obj.MaxRows.Value).CopyToDataTable
                        End If

                        obj.MasterData = table
                        CacheItemList.Add(obj)
                        obj.Finalise(userName, tick, Nothing, Nothing, Nothing, False)
                    Catch DBex As SqlException
                        obj.Finalise(userName, tick, Nothing, Nothing, DBex, False)
                    Catch ex As Exception
                        obj.Finalise(userName, tick, Nothing, ex, Nothing, False)
                    Finally
                        If connection IsNot Nothing Then
                            connection.CloseConn()
                        End If
                        connection.Dispose()
                        adaptor.Dispose()
                    End Try
                    If Not obj.Success Then
                        Return obj
                    End If

                End If

                ' The callback is given the cached item, before filtering.
                If obj.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(obj)
                Return obj.ApplyLinq(SpouseDeductionID)

            Finally
                ' Also runs for the early returns above.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

End Namespace
