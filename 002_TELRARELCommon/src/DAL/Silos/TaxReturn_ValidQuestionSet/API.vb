' Loads the valid question set for a tax return and screen through a stored procedure and keeps
' the results in an in-memory cache shared by calls on the same API instance. Get checks row
' security, resolves the caller's username and drops expired cache entries. It then either reuses
' a matching entry or queries the database, caps the row count, and returns a per-user filtered
' copy through CacheItem.ApplyLinq. CacheItem carries the two optional keys, builds the query
' parameters from them and does the client-based row filtering. Fields names the result columns
' that this filtering relies on.
Imports Microsoft.Data.SqlClient
Imports Microsoft.VisualBasic.CompilerServices
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports System.Collections.Concurrent

Namespace DAL.Silos.TaxReturn_ValidQuestionSet
Public Class API
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    Friend Property CacheItemList As BlockingCollection(Of CacheItem)
    Friend Property CacheName As String
    ''' <summary>
    ''' True when exactly one cached item carries the given ID.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
        CacheItemList = New BlockingCollection(Of CacheItem)
        CacheName = "TaxReturn_ValidQuestionSet"
        _appDbCredentials = appDbCredentials
    End Sub
    ''' <summary>
    ''' All filters are optional; a Nothing key is sent to the procedure as is and must match a
    ''' cached item's key exactly for that item to be reused. The hourglass is hidden in the outer
    ''' Finally on every path, including the early returns.
    ''' </summary>
    Public Function [Get](Optional ByVal TaxReturnID As Integer? = Nothing, Optional ByVal WinScreenID As Integer? = Nothing, Optional ByVal WebUID As Integer? = Nothing) As CacheItem
        Dim cmd As SqlCommand = Nothing
        Dim dbCache As New CacheItem(TaxReturnID, WinScreenID)
        dbCache.ProcName = "usp_GetTaxReturn_ValidQuestionSet"
        dbCache.RootName = "TaxReturn_ValidQuestionSet"
        dbCache.RootDisplayName = "TDO"

        Dim username As String = Nothing
        Dim DateLoaded As Long?
        Dim dtb As DataTable

        Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            ' With row security on, a call without a user gets an empty finalised item back,
            ' without querying or caching anything.
            If Helpers.RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                dbCache.Finalise(Nothing, Nothing, , , , True)
                Return dbCache
            End If

            ' A failed user lookup ends the call with that lookup's error. Otherwise the first
            ' row's composite username is passed to Finalise for this result.
            If WebUID.HasValue Then
                Dim ci_User As Framework.CacheItem
                ci_User = Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not ci_User.Success Then
                    dbCache.Finalise(username, , ci_User.ExtendedErrorMessage)
                    Return dbCache
                Else
                    username = ci_User.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If
            End If

            ' BlockingCollection is a FIFO queue by default, so taking and re-adding Count times
            ' cycles each item once and keeps only those whose expiry is still in the future.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            ' The latest-expiring entry is checked first. In either branch, an entry is reused
            ' only when both TaxReturnID and WinScreenID match exactly.
            For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                If cachedItem.IsMaxRows Then
                    If Not GeneralHelpers.ExactMatch(cachedItem.TaxReturnID, TaxReturnID) OrElse Not GeneralHelpers.ExactMatch(cachedItem.WinScreenID, WinScreenID) Then Continue For
                    dbCache = cachedItem
                    Exit For
                Else
                    If GeneralHelpers.ExactMatch(cachedItem.TaxReturnID, TaxReturnID) AndAlso GeneralHelpers.ExactMatch(cachedItem.WinScreenID, WinScreenID) Then
                        dbCache = cachedItem
                        Exit For
                    End If
                End If

            Next

            ' No cached match left MasterData empty, so the timeout, expiry and row-limit settings
            ' for this procedure are read and the database is queried.
            If dbCache.MasterData Is Nothing Then
                ' The ticks of the load time serve as the cache ID.
                dbCache.CacheItemID = Date.Now.Ticks
                dbCache.QueryTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_ValidQuestionSet)
                dbCache.CacheExpiryMins = Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_ValidQuestionSet)
                dbCache.MaxRows = Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_ValidQuestionSet)

                Dim cnx As Connection = New Connection
                Dim da As New SqlDataAdapter
                dtb = New DataTable

                DateLoaded = DateTime.Now.Ticks

                'START Primary SQL Command #1
                dbCache.Parameters = dbCache.SQLParameters

                Try
                    Helpers.RENNONOR.ShowDALHourGlass?.Invoke

                    If Not cnx.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(cnx.ConnectionError)
                    End If
                    cmd = New SqlCommand With {
                        .Connection = cnx.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = dbCache.QueryTimeout,
                        .CommandText = dbCache.ProcName
                    }
                    cmd.Parameters.AddRange(dbCache.SQLParameters.ToArray)

                    da.SelectCommand = cmd

                    ' BeginLoadData suspends notifications and constraint checks while Fill adds
                    ' rows; EndLoadData turns them back on.
                    dtb.BeginLoadData()
                    da.Fill(dtb)
                    dtb.EndLoadData()

                    ' Extra rows are cut off. For example, 1200 rows with MaxRows 1000 keeps the
                    ' first 1000 and flags the item so the max-rows handler can react.
                    If dtb.Rows.Count > dbCache.MaxRows Then
                        dbCache.IsMaxRows = True
                        dtb = dtb.AsEnumerable.Take(dbCache.MaxRows).CopyToDataTable
                    End If

                    dbCache.MasterData = dtb


                    'END Primary SQL Command #1

                    CacheItemList.Add(dbCache)

                    ' Reaching this line means the fill succeeded and the item was cached;
                    ' Finalise then records the username and load time.
                    dbCache.Finalise(username, DateLoaded)
                Catch ex1 As SqlException
                    ' SQL errors and other errors go to different Finalise arguments, so the item
                    ' carries the failure instead of the call throwing.
                    dbCache.Finalise(username, DateLoaded, , , ex1)
                Catch ex2 As Exception
                    dbCache.Finalise(username, DateLoaded, , ex2)
                Finally
                    ' The connection is closed and the adapter released whether or not the query
                    ' succeeded.
                    If cnx IsNot Nothing Then cnx.CloseConn()
                    cnx.Dispose()
                    da.Dispose()
                End Try

                ' A failed load is returned as is, without row filtering.
                If Not dbCache.Success Then
                    Return dbcache
                End If
            End If

            ' The max-rows handler receives the shared cached item, before any per-user filtering.
            If dbCache.IsMaxRows Then Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(dbCache)
            ' Successful calls receive a new item from ApplyLinq, so changes to its table do not
            ' reach the cached one.
            Return dbCache.ApplyLinq(WebUID)
        Finally
            Helpers.RENNONOR.HideDALHourGlass?.Invoke
        End Try
    End Function
End Class

Public Class CacheExpiry
    Public Sub New()

    End Sub
End Class

''' <summary>
''' Keys one cached result by TaxReturnID and WinScreenID; SQLParameters passes both to the
''' procedure as Int inputs.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem
    Public Property TaxReturnID As Integer?
    Public Property WinScreenID As Integer?

    Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From {
                CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID),
                CreateParameter("WinScreenID", SqlDbType.Int, ParameterDirection.Input, WinScreenID)
            }
        End Get
    End Property
    Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Dim lstReturn As New List(Of Microsoft.Data.SqlClient.SqlParameter)
            lstReturn.AddRange(SQLParameters)
            Return lstReturn
        End Get
    End Property

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(TaxReturnID As Integer?, WinScreenID As Integer?)
        Me.TaxReturnID = TaxReturnID
        Me.WinScreenID = WinScreenID
    End Sub
    ''' <summary>
    ''' Builds a new item carrying this one's metadata and a copy of its table. With a WebUID, rows
    ''' whose CLIENTID is set but not among the user's row-security clients are dropped, and rows
    ''' with a null CLIENTID are kept.
    ''' </summary>
    Public Function ApplyLinq(ByVal WebUID As Integer?) As CacheItem
        Dim l_MasterData As DataTable
        Dim lstSecurityClientID As List(Of Integer?)

        Dim tmp = New CacheItem(TaxReturnID, WinScreenID)

        tmp.CacheItemID = CacheItemID
        tmp.CacheExpiryMins = CacheExpiryMins
        tmp.ExpiryDateTime = ExpiryDateTime
        tmp.ProcName = ProcName
        tmp.RootName = RootName
        tmp.RootDisplayName = RootDisplayName
        tmp.IsMaxRows = IsMaxRows

        lstSecurityClientID = New List(Of Integer?)
        If WebUID.HasValue Then
            lstSecurityClientID = Helpers.GeneralHelpers.DistinctValues(Of Integer?)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.RowSecurity.Get(, WebUID).Data, Silos.RowSecurity.Fields.CLIENTID)
        End If


        If WebUID.HasValue Then
            Dim rws As IEnumerable(Of DataRow)
            Try
                rws = MasterData.AsEnumerable.Where(Function(row)
                                                        If WebUID.HasValue Then
                                                            If row.Field(Of Integer?)(Fields.CLIENTID).HasValue Then Return lstSecurityClientID.Contains(row.Field(Of Integer?)(Fields.CLIENTID))
                                                        End If
                                                        Return True
                                                    End Function
                ).Select(Function(row) row)

            Catch ex As Exception
                Throw New Exception("Linq filtering exception for TaxReturn_ValidQuestionSet", ex)
            End Try

            ' An empty result becomes an empty Clone, because CopyToDataTable throws on an empty
            ' sequence.
            If rws IsNot Nothing AndAlso rws.Count > 0 Then
                l_MasterData = rws.CopyToDataTable
            Else
                l_MasterData = MasterData.Clone
            End If
        Else
            l_MasterData = MasterData.Copy
        End If
        tmp.MasterData = l_MasterData
        Return tmp
    End Function

End Class
End Namespace
