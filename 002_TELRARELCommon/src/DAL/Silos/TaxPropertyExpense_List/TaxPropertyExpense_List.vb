#Region "Imports"
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
#End Region

Namespace DAL.Silos.TaxPropertyExpense_List

    ' [CacheItem] extended class for the view "v_TaxPropertyExpense_List"
    Public Class CacheItem
        Inherits DAL.Framework.CacheItem

#Region "CacheItem members"

        ' This contains the parameters used in "GetList", identifying a row in the "view or SP" that is used to populate the CacheItem
        Property TaxPropertyID As Nullable(Of Integer)
        Property TaxReturnID As Nullable(Of Integer)

        ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim result As New List(Of SqlParameter) From
                {
                    Helpers.ParameterHelper.CreateParameter("TaxPropertyID", SqlDbType.Int, ParameterDirection.Input, TaxPropertyID),
                    Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
                }

                Return result
            End Get
        End Property

        ' Extra linq parameters that are used to filter this data currently held in a cache
        ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get

                Dim result As New List(Of SqlParameter)
                result.AddRange(SQLParameters)

                Return result
            End Get
        End Property


        Sub New()

        End Sub

        Sub New(ByVal TaxPropertyID As Nullable(Of Integer), ByVal TaxReturnID As Nullable(Of Integer))
            Me.TaxPropertyID = TaxPropertyID
            Me.TaxReturnID = TaxReturnID
        End Sub

        ''' <summary>
        ''' Takes an existing cache item and applies additional filtering (used from the DAL API)
        ''' </summary>
        ''' <param name="TaxPropertyID"></param>
        ''' <returns></returns>
        Public Function ApplyLinq(ByVal TaxPropertyID As Nullable(Of Integer)) As CacheItem

            ' The result keeps the stored item's TaxPropertyID and TaxReturnID. Its metadata and
            ' rows are copied across below.
            Dim cached As New CacheItem(Me.TaxPropertyID, Me.TaxReturnID)
            With cached
                .CacheItemID = Me.CacheItemID
                .CacheExpiryMins = Me.CacheExpiryMins
                .ExpiryDateTime = Me.ExpiryDateTime
                .ProcName = Me.ProcName
                .RootName = Me.RootName
                .RootDisplayName = Me.RootDisplayName
                .IsMaxRows = Me.IsMaxRows
                .MasterData = Me.MasterData ' the procedure already filtered on TaxPropertyID
            End With


            Return cached ' Filtered list

        End Function
#End Region

    End Class
    Public Class CacheExpiry

    End Class

    ' [API] class (no DB CRUD methods=READ only as it is a read-only-silo)
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

    #Region "API Member variables"

        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

        ' The name of the "Root XML node" (i.e. <TaxPropertyExpense_List/>) in the cached XML. This must match the name within the CacheItem
        Friend Property CacheName As String = "TaxPropertyExpense_List"

    #End Region

    #Region "API Public properties"

        ''' <summary>
        ''' Simple check to see if the [CacheName] exists in the API
        ''' </summary>
        ''' <param name="id"></param>
        ''' <returns></returns>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' Default property, so api(id) performs this check. It is True only when exactly
                ' one item has this ID.
                Return CacheItemList.Where(Function(item As CacheItem) item.CacheItemID = id).Count = 1
            End Get
        End Property

    #End Region

    #Region "API Public methods"

        ''' <summary>
        ''' Get the Cache (perform an internal "Cache.GetOrAdd" and any "Api.CreateTaxPropertyExpense_List" specific behaviour
        ''' </summary>
        ''' <param name="TaxPropertyID"></param>
        ''' <param name="TaxReturnID"></param>
        ''' <returns></returns>
        Public Function [Get](Optional ByVal TaxPropertyID As Nullable(Of Integer) = Nothing, Optional ByVal TaxReturnID As Nullable(Of Integer) = Nothing) As CacheItem

            Dim cache As New CacheItem(TaxPropertyID, TaxReturnID)
            cache.ProcName = "usp_GetTaxPropertyExpense_List" ' Identify the SP for all manually coded actions (below)
            cache.RootName = "TaxPropertyExpense_List"
            cache.RootDisplayName = "TaxPropertyExpense_List"

            ' This silo takes no WebUID, so this stays Nothing and Finalise never receives a user
            ' name.
            Dim compositeUserName As String = Nothing ' Cached value
            ' Updated on every call, including cache hits.
            RENNONOR.LastActivityDateTime = DateTime.Now
            Try ' The database call is wrapped in a Try/Catch/Finally to handle/log any network issues and ensure the dataset object is always disposed.

                ' Purge all cache items that have expired
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next



                ' Find the first (latest dated) item to match our search criteria
                For Each item As CacheItem In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                    ' Items with the latest expiry are tried first and the first match wins.
                    If item.IsMaxRows Then ' There are more rows than this DAL can hold in its cache
                        ' A truncated item holds only the first MaxRows rows, so it is reused only
                        ' for exactly the same IDs.
                        If Common.Helpers.GeneralHelpers.ExactMatch(item.TaxPropertyID, TaxPropertyID) AndAlso
                           Common.Helpers.GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                            ' Match found, therefore has to be done with a DB call (and probably sent back to the above tier - as it is maxed out).
                            ' Therefore...Create a new cache item (object) and proceed to pick up the data
                            cache = item
                            Exit For
                        End If
                    Else ' Return All rows (either unfiltered or count less than the (DAL specific) MaxRows value 

                        ' If we have not passed anything into a particular parameters then we accept all export methods
                        ' e.g. If we do not pass a 'ClientID' then we accept all matches to ClientID
                        If Not item.TaxPropertyID.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.TaxPropertyID, TaxPropertyID) Then
                            ' Unlike the property check above, a stored item without a TaxReturnID
                            ' is not a wildcard here. The return IDs must pass ExactMatch.
                            If Common.Helpers.GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                                cache = item
                                Exit For
                            End If
                        End If
                    End If
                Next

                ' Items are added to CacheItemList only after MasterData is set, so a non-null
                ' MasterData means a cached item matched.
                If cache.MasterData Is Nothing Then ' There is no match in cache, so we must find the cache

                    ' cache the current timestamp as '.CacheItemID' -> used later to identify this query in the cache.
                    cache.CacheItemID = DateTime.Now.Ticks

                    '******************************************************************************************************************************************
                    ' Set up any specific cache rules and constraints (overriden from each [Base].xml -> here!
                    cache.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxPropertyExpense_List)
                    ' The same number is passed to the timeout lookup above and to MaxRows below.
                    ' Keep all three in step.
                    cache.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxPropertyExpense_List)
                    cache.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxPropertyExpense_List)
                    '******************************************************************************************************************************************

                    Dim xadoConnection As New Connection
                    Dim xadoAdapter As New SqlDataAdapter
                    Dim xadoCommand As SqlCommand

                    Dim foundData As New DataTable
                    Dim startTick = DateTime.Now.Ticks

                    ' Set any code values regarding parameters
                    cache.Parameters = cache.SQLParameters

                    Try ' The data acquisition is wrapped in a Try/Catch/Finally to handle/log any network issues, and insure it always cleans up before it exits

                        RENNONOR.ShowDALHourGlass?.Invoke() ' Show any attached 'Hour glass'

                        Dim res As Boolean = xadoConnection.OpenConn(_appDbCredentials.Server,
                                                                     _appDbCredentials.Database,
                                                                     _appDbCredentials.UserName,
                                                                     _appDbCredentials.Password)
                        If Not res Then Throw New Exception(xadoConnection.ConnectionError)

                        xadoCommand = New SqlCommand With {
                            .Connection = xadoConnection.Conn,
                            .CommandType = System.Data.CommandType.StoredProcedure,
                            .CommandTimeout = cache.QueryTimeout,
                            .CommandText = cache.ProcName
                            }
                        ' SQLParameters builds new SqlParameter objects on every read. A
                        ' SqlParameter can belong to only one collection at a time, so the command
                        ' takes a fresh list rather than cache.Parameters.
                        xadoCommand.Parameters.AddRange(cache.SQLParameters.ToArray)

                        xadoAdapter.SelectCommand = xadoCommand
                        foundData.BeginLoadData()
                        xadoAdapter.Fill(foundData)
                        foundData.EndLoadData()

                        Dim RowsRequested = foundData.Rows.Count
                        ' Example: with MaxRows 500, a result of 750 rows sets IsMaxRows and keeps
                        ' the first 500.
                        If cache.MaxRows IsNot Nothing AndAlso RowsRequested > cache.MaxRows Then ' Note; if MaxRows is Nothing, then Boolean check (expression) is False
                            cache.IsMaxRows = True
                            ' Trim the amount of rows down to just (n)
                            foundData = foundData.AsEnumerable.Take(cache.MaxRows).CopyToDataTable
                        End If

                        ' MasterData is set and the item is added to CacheItemList only after a
                        ' successful fill, so a failed fetch is never cached.
                        cache.MasterData = foundData

                        ' Place in the cache
                        CacheItemList.Add(cache)
                        cache.Finalise(compositeUserName, startTick)

                    Catch ex As SqlException
                        cache.Finalise(compositeUserName, startTick, , , ex)
                    Catch ex As Exception
                        cache.Finalise(compositeUserName, startTick, , ex)
                    Finally
                        xadoConnection?.CloseConn()
                        xadoConnection.Dispose()
                        xadoAdapter.Dispose()
                    End Try

                    ' On failure the item is returned with its error details.
                    If Not cache.Success Then Return cache

                End If

                ' IsMaxRows may come from a matched cached item, so the handler also fires on
                ' cache hits.
                If cache.IsMaxRows Then
                    ' The current data set is (or has been) maxed out - maxRows to be displayed on screen/report is less,
                    ' therefore if this module is being called from a multi-tier setup, then we cant rely purely on the DAL cache management for the app cache management
                    ' Therefore we must inform the upper tier layer of our MaxRows situation (Our cache specials (MaxRows for us) is different to the calling tier 
                    ' MaxRows - up down??)
                    RENNONOR.HandleDALIsMaxRows?.Invoke(cache)

                End If

                Return cache.ApplyLinq(TaxPropertyID)

            Finally

                ' Runs on every return, including cache hits where no hour glass was shown, so an
                ' attached handler must accept Hide without Show.
                RENNONOR.HideDALHourGlass?.Invoke() ' Hide any attached 'Hour glass'

            End Try

        End Function

    #End Region

    End Class

End Namespace
