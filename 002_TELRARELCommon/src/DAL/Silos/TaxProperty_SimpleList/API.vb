Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TaxProperty_SimpleList
Public Class API
    ReadOnly _appDbCredentials As AppDBCredentials 'needs to be provided when this object is instantiated

    '***************************************************************************************
    'This API represents the DAL for the collection. It contains a collection of SimpleL cache
    'items and standard procedures to populate and access the cache
    '***************************************************************************************
    '
    '****************************************************************************************
    'TaxProperty_SimpleList List - each time a different table or SP is need to populate the list
    'an instance of the List is added to the Lists.  Each List represents a discrete unit of cached data
    '****************************************************************************************
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxProperty_SimpleList"
    ''' <summary>
    ''' Does this cache exist?
    ''' </summary>
    ''' <param name="id"></param>
    ''' <returns></returns>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one cached item has this ID. No match and duplicate IDs both
            ' give False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Return an existing or get a new cache item containing the requested data
    ''' </summary>
    ''' <param name="TaxPropertyID"></param>
    ''' <param name="TaxReturnID"></param>
    ''' <param name="HasPropertyExpense"></param>
    ''' <param name="HasPropertyImprovement"></param>
    ''' <param name="WebUID"></param>
    ''' <returns></returns>
    Public Overloads Function [Get](Optional TaxPropertyID As Integer? = Nothing, Optional TaxReturnID As Integer? = Nothing, Optional HasPropertyExpense As Boolean = False, Optional HasPropertyImprovement As Boolean = False, Optional WebUID As Integer? = Nothing) As CacheItem
        ' The four filter values form the cache key. WebUID is not part of it and is passed only
        ' to ApplyLinq at 416.
        Dim cacheItem As New CacheItem(TaxPropertyID, TaxReturnID, HasPropertyExpense, HasPropertyImprovement)
        With cacheItem
            .ProcName = "usp_GetTaxProperty_SimpleList"
            .RootName = "TaxProperty_SimpleList"
            .RootDisplayName = "TaxProperty_SimpleList"
        End With
        Dim userName As String = Nothing
        LastActivityDateTime = Date.Now
        Try

            '##################################################################################################
            '                                       *** SECURITY ***
            'If we are using row based security (RENNONOR.RowSecurityXXX has been populated in InitFramework) then
            'we need to ensure that the caller of this method belongs to one of the organisations specified in 
            'RENNONOR.RowSecurityOrganisations().  We must find out the UID that is mapped to the caller and then 
            'ensure that the specific WEBUID parameter value provided by the UID is contained in the 
            'RENNONOR.RowSecurityOrganisation() array (i.e. we restrict PeopleFilter, OrgFilter or neither depending
            'on the configured row security).
            '2020: neither Telrarel use this ISA API. The callers (presently just Task 96) of this API are configured
            'for row security by PROC so we will always leave this failure handler in place. 
            '##################################################################################################
            If IsRowSecurity AndAlso Not WEBUID.HasValue Then
                'If no WEBUID was provided (i.e. we don't know the calling Org UIDs): Fail immediately
                cacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return cacheItem
            End If

            Dim rc As Framework.CacheItem
            ' When no WebUID is given and row security is off, userName stays Nothing for
            ' Finalise.
            If WEBUID.HasValue Then
                rc = DataLayer.DBUser_DALSecurity.Get(WEBUID)
                ' A failed security lookup stops the call, and its error message is passed through
                ' to this item.
                If Not rc.Success Then
                    cacheItem.Finalise(userName, Nothing, rc.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return cacheItem
                End If
                ' Reads only the first row. If the lookup returns no rows, the exception leaves
                ' Get, because the outer Try has only a Finally.
                userName = rc.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If
            '##################################################################################################

            '##################################################################################################
            'remove any cache items that must be refreshed (i.e. timeout has expired)
            '##################################################################################################
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next
            '##################################################################################################
            'does a cache item for the requested data exist?
            '##################################################################################################
            For Each item As CacheItem In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                ' A truncated item lacks rows, so it can serve only a request whose four filters
                ' match exactly.
                If item.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(item.TaxPropertyID, TaxPropertyID) AndAlso
                        GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) AndAlso
                        GeneralHelpers.ExactMatch(item.HasPropertyExpense, HasPropertyExpense) AndAlso
                        GeneralHelpers.ExactMatch(item.HasPropertyImprovement, HasPropertyImprovement) Then
                        cacheItem = item
                        Exit For
                    Else
                        'this cache item was earlier truncated by MaxRows (i.e. more rows available than displayed)
                        'but does not satisfy the present request, so it cannot be used - need a fresh query
                    End If
                Else
                    ' A full item serves any request it covers, and ApplyLinq narrows it
                    ' afterwards. A Nothing ID or False flag on the cached item matches any
                    ' request value. Example: an item cached with TaxReturnID 7 and no
                    ' TaxPropertyID serves TaxPropertyID 42 with TaxReturnID 7.
                    If item.TaxPropertyID Is Nothing OrElse GeneralHelpers.ExactMatch(item.TaxPropertyID, TaxPropertyID) Then
                        If item.TaxReturnID Is Nothing OrElse GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                            ' A cached True flag matches only a request of True. A cached False
                            ' flag matches either value.
                            If Not item.HasPropertyExpense OrElse item.HasPropertyExpense = HasPropertyExpense Then
                                If Not item.HasPropertyImprovement OrElse item.HasPropertyImprovement = HasPropertyImprovement Then
                                    'the entire data set (as filtered by the SP parameters) was retrieved on an earlier call
                                    'this cached data set therefore satisfies this call
                                    cacheItem = item
                                    Exit For
                                End If
                            End If
                        End If
                    End If

                    'this cache item was retrieved with different seach parameters and therefore
                    'does not satisfy the requirements of this call - need a fresh query
                End If
            Next
            '##################################################################################################

            If cacheItem.MasterData Is Nothing Then
                'The requested data isn't cached or it isn't fully cached.
                'We need to get a fresh (full) data set from the db for this cache item.

                With cacheItem
                    .CacheItemID = Date.Now.Ticks 'create a new cacheitemid to uniquely identify this data set
                    ' Same lookups as the grid list, but with this list's own key.
                    .QueryTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxProperty_SimpleList)
                    .CacheExpiryMins = DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxProperty_SimpleList)
                    .MaxRows = DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxProperty_SimpleList)
                End With

                Dim conn As New Connection
                Dim cmd As SqlCommand
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable

                Dim dbAccessStart As Long = Date.Now.Ticks
                cacheItem.Parameters = cacheItem.SQLParameters

                'Execute
                Try
                    RENNONOR.ShowDALHourGlass?.Invoke
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If
                    cmd = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = cacheItem.QueryTimeout,
                        .CommandText = cacheItem.ProcName
                    }
                    cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
                    da.SelectCommand = cmd
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    'handle MaxRows limit breach and remove unwanted rows if necessary
                    Dim masterCount As Integer = dt.Rows.Count
                    ' Example: with MaxRows 200 and 250 rows returned, 200 rows are kept and
                    ' IsMaxRows is set. With MaxRows 0 and any rows, CopyToDataTable throws and
                    ' the generic catch handles it.
                    If masterCount > cacheItem.MaxRows Then
                        cacheItem.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable()
                    End If
                    cacheItem.MasterData = dt

                    ' Only successful loads reach this line, so failed queries are never cached.
                    CacheItemList.Add(cacheItem) 'add this lot to the cache
                    cacheItem.Finalise(userName, dbAccessStart, Nothing, Nothing, Nothing, False)
                Catch ex_sql As SqlException
                    cacheItem.Finalise(userName, dbAccessStart, Nothing, Nothing, ex_sql, False)
                Catch ex As Exception
                    cacheItem.Finalise(userName, dbAccessStart, Nothing, ex, Nothing, False)
                Finally
                    conn?.CloseConn()
                    conn.Dispose()
                    da.Dispose()
                End Try

                ' A failure returns the item as is, skipping the MaxRows handler and ApplyLinq.
                If Not cacheItem.Success Then Return cacheItem
            End If

            If cacheItem.IsMaxRows Then HandleDALIsMaxRows?.Invoke(cacheItem)
            ' Both cached and fresh items are filtered here by the request values, including
            ' WebUID. The result of ApplyLinq is returned, not cacheItem itself.
            Return cacheItem.ApplyLinq(TaxPropertyID, TaxReturnID, HasPropertyExpense, HasPropertyImprovement, WebUID) 'return the cache item that was previously retrieved from cache
        Finally
            HideDALHourGlass?.Invoke
        End Try
    End Function
End Class
End Namespace
