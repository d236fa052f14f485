#Region "Imports"
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
#End Region

Namespace DAL.Silos.TaxPropertyExpense_FullList

    ' [CacheItem] extended class for the view "v_TaxPropertyExpense_FullList"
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
        ''' <param name="TaxReturnID"></param>
        ''' <param name="WebUID"></param>
        ''' <returns></returns>
        Public Function ApplyLinq(ByVal TaxPropertyID As Nullable(Of Integer), ByVal TaxReturnID As Nullable(Of Integer), ByVal WebUID As Nullable(Of Integer)) As CacheItem

            ' The With block overwrites the IDs given to the constructor, so the result carries
            ' the requested TaxPropertyID and TaxReturnID rather than the stored item's, and the
            ' filter below reads them from cached. Example: a stored item for (Nothing, 7) asked
            ' for (3, 7) yields an item for (3, 7) holding only property 3's rows.
            Dim cached As New CacheItem(Me.TaxPropertyID, Me.TaxReturnID) With {.TaxPropertyID = TaxPropertyID, .TaxReturnID = TaxReturnID}
            With cached
                .CacheItemID = Me.CacheItemID
                .CacheExpiryMins = Me.CacheExpiryMins
                .ExpiryDateTime = Me.ExpiryDateTime
                .ProcName = Me.ProcName
                .RootName = Me.RootName
                .RootDisplayName = Me.RootDisplayName
                .IsMaxRows = Me.IsMaxRows
            End With

            ' This module uses row security, so get a list of Client IDs that this user has access to
            Dim laClientID As New List(Of Nullable(Of Integer))
            If WebUID.HasValue Then
                laClientID = Common.Helpers.GeneralHelpers.DistinctValues(Of Nullable(Of Integer))(Common.Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
            End If

            ' When this condition is False the caller gets a Copy of MasterData, so changes to the
            ' result do not reach the cached table.
            If WebUID.HasValue OrElse (LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0) Then

                ' CopyToDataTable throws on an empty sequence, so an empty match must go through
                ' Clone, which keeps the columns without rows.
                Dim rows As IEnumerable(Of DataRow)
                Try
                    ' Rows with a null CLIENTID pass the row-security test for every user. The
                    ' test is skipped entirely when no WebUID is given.
                    rows = From row As DataRow In MasterData.AsEnumerable
                           Where (Not WebUID.HasValue OrElse (Not row.Field(Of Nullable(Of Integer))(Fields.CLIENTID).HasValue OrElse laClientID.Contains(row.Field(Of Nullable(Of Integer))(Fields.CLIENTID)))) AndAlso
                           (cached.TaxPropertyID Is Nothing OrElse (If(cached.TaxPropertyID Is Nothing, False, row.Field(Of Nullable(Of Integer))(Fields.TAXPROPERTYID) = cached.TaxPropertyID))) AndAlso
                           (cached.TaxReturnID Is Nothing OrElse (If(cached.TaxReturnID Is Nothing, False, row.Field(Of Nullable(Of Integer))(Fields.TAXRETURNID) = cached.TaxReturnID)))
                           Select row
                Catch ex As Exception
                    ' Any Linq specific error will be LinqFilter in nature
                    Throw New Exception("Linq filtering exception for TaxPropertyExpense_FullList", ex)
                End Try

                ' If any rows exist that match the criteria then push them into the cache, else produce an empty table
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    ' Only select matched rows
                    cached.MasterData = rows.CopyToDataTable
                Else
                    ' If (for example) we had a list of 10 rows in the cache (all for company ID 1) but we wanted those for Row-Security user 
                    ' who can only see client 0 then we need to return an empty table. Hence we clone the table without rows
                    cached.MasterData = MasterData.Clone
                End If
            Else
                ' No additional filtering is required
                cached.MasterData = MasterData.Copy
            End If

            Return cached ' Filtered list

        End Function
#End Region

    End Class

    Public Module Fields
        Public EXPENSETYPEID As String = "EXPENSETYPEID"
        Public TAXPROPERTYEXPENSEID As String = "TAXPROPERTYEXPENSEID"
        Public TAXPROPERTYID As String = "TAXPROPERTYID"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public EXPENSETYPENAME As String = "EXPENSETYPENAME"
        Public CLIENTID As String = "CLIENTID"
        Public PRIORYEAREXPENSEAMTUSD As String = "PRIORYEAREXPENSEAMTUSD"
        Public EXPENSEAMTTEXT As String = "EXPENSEAMTTEXT"
    End Module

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

        ' The name of the "Root XML node" (i.e. <TaxPropertyExpense_FullList/>) in the cached XML. This must match the name within the CacheItem
        Friend Property CacheName As String = "TaxPropertyExpense_FullList"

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
                ' one item has this ID, and CacheItemID is taken from DateTime.Now.Ticks when the
                ' item is fetched.
                Return CacheItemList.Where(Function(item As CacheItem) item.CacheItemID = id).Count = 1
            End Get
        End Property

    #End Region

    #Region "API Public methods"

        ''' <summary>
        ''' Get the Cache (perform an internal "Cache.GetOrAdd" and any "Api.CreateTaxPropertyExpense_FullList" specific behaviour
        ''' </summary>
        ''' <param name="TaxPropertyID"></param>
        ''' <param name="TaxReturnID"></param>
        ''' <param name="WebUID"></param>
        ''' <returns></returns>
        Public Function [Get](Optional ByVal TaxPropertyID As Nullable(Of Integer) = Nothing, Optional ByVal TaxReturnID As Nullable(Of Integer) = Nothing, Optional ByVal WebUID As Nullable(Of Integer) = Nothing) As CacheItem

            ' Built with the requested IDs. It remains the result only when no cached item
            ' matches.
            Dim cache As New CacheItem(TaxPropertyID, TaxReturnID)
            cache.ProcName = "usp_GetTaxPropertyExpense_FullList" ' Identify the SP for all manually coded actions (below)
            cache.RootName = "TaxPropertyExpense_FullList"
            cache.RootDisplayName = "TaxPropertyExpense_FullList"

            Dim compositeUserName As String = Nothing ' Cached value
            ' Updated on every call, including cache hits and early returns.
            RENNONOR.LastActivityDateTime = DateTime.Now
            Try ' The database call is wrapped in a Try/Catch/Finally to handle/log any network issues and ensure the dataset object is always disposed.

                ' If this SP is user-security aware, then ensure the 'DAL call' also passes a validated WebUID as a "Session UID" into the DAL
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    ' We do not have a user ID for a user-secure protected DB function (Yet not accessing the DAL via a the Web V1 Auth endpoint)
                    cache.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    ' Returns before any cache or database access, so no rows are served when row
                    ' security is on and no user ID is given.
                    Return cache
                End If

                ' If the User Security method provides a User ID, then get the Composite UserName (first/lastname)
                ' The composite user name will be cached as part of the cache item. Thus we can skip over and use the cached value for all future returns
                If WebUID.HasValue Then
                    Dim webUserCache = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not webUserCache.Success Then
                        cache.Finalise(compositeUserName, Nothing, webUserCache.ExtendedErrorMessage, Nothing, Nothing)
                        Return cache
                    End If
                    ' Relies on a successful user lookup returning at least one row.
                    compositeUserName = webUserCache.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If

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
                        ' for exactly the same IDs, since a wider or narrower request could need
                        ' rows it does not hold.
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
                            ' An item stored with no TaxPropertyID or no TaxReturnID holds rows
                            ' for every value of that ID, so it can serve any request and
                            ' ApplyLinq narrows the rows afterwards.
                            If Not item.TaxReturnID.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                                cache = item
                                Exit For
                            End If
                        End If
                    End If
                Next

                ' Items are added to CacheItemList only after MasterData is set. A non-null
                ' MasterData here means a cached item matched, and a null one means the new item
                ' built above.
                If cache.MasterData Is Nothing Then ' There is no match in cache, so we must find the cache

                    ' cache the current timestamp as '.CacheItemID' -> used later to identify this query in the cache.
                    cache.CacheItemID = DateTime.Now.Ticks

                    '******************************************************************************************************************************************
                    ' Set up any specific cache rules and constraints (overriden from each [Base].xml -> here!
                    cache.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxPropertyExpense_FullList)
                    ' The same number is passed to the timeout lookup above and to MaxRows below.
                    ' Keep all three in step.
                    cache.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxPropertyExpense_FullList)
                    cache.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxPropertyExpense_FullList)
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
                        ' the first 500. With exactly 500 rows nothing is trimmed.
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

                    ' On failure the item is returned with its error details and without row
                    ' filtering.
                    If Not cache.Success Then Return cache

                End If

                ' IsMaxRows may come from a matched cached item, so the handler fires on cache
                ' hits as well as fresh fetches.
                If cache.IsMaxRows Then
                    ' The current data set is (or has been) maxed out - maxRows to be displayed on screen/report is less,
                    ' therefore if this module is being called from a multi-tier setup, then we cant rely purely on the DAL cache management for the app cache management
                    ' Therefore we must inform the upper tier layer of our MaxRows situation (Our cache specials (MaxRows for us) is different to the calling tier 
                    ' MaxRows - up down??)
                    RENNONOR.HandleDALIsMaxRows?.Invoke(cache)

                End If

                ' Only the filtered copy is returned. The cached item stays unfiltered in
                ' CacheItemList for later requests.
                Return cache.ApplyLinq(TaxPropertyID, TaxReturnID, WebUID)

            Finally

                ' Runs on every return, including cache hits and early returns where no hour glass
                ' was shown, so an attached handler must accept Hide without Show.
                RENNONOR.HideDALHourGlass?.Invoke() ' Hide any attached 'Hour glass'

            End Try

        End Function

    #End Region

    End Class

End Namespace
