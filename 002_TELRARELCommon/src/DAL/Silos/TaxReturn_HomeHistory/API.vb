Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos.WebUser
Imports TELRAREL.Common.DAL.Silos.DBUser_DALSecurity
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Linq

Namespace DAL.Silos.TaxReturn_HomeHistory

    ''' <summary>
    ''' Cache of TaxReturn_HomeHistory results for this silo, matched by TaxReturnID and expired by
    ''' ExpiryDateTime.
    ''' </summary>
    Public Class API

#Region " Properties "

        ''' <summary>
        ''' The primary cache storage
        ''' </summary>
        ''' <remarks></remarks>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        ''' <summary>
        ''' The unique prefix for this silo
        ''' </summary>
        ''' <remarks></remarks>
        Friend Property CacheName As String = "TaxReturn_HomeHistory"

#Region " Database connection properties "

        Private ReadOnly _appDbCredentials As AppDBCredentials
#End Region

        ''' <summary>
        ''' True only when exactly one entry has this ID; both zero and duplicate entries give
        ''' False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

#Region " Class ctors "

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region " API endpooints "

        Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem
            Dim data As CacheItem = New CacheItem(TaxReturnID)
            data.ProcName = "usp_GetTaxReturn_HomeHistory"
            data.RootName = "TaxReturn_HomeHistory"
            data.RootDisplayName = "TaxReturn_HomeHistory"

            Dim hasAccessUserName As String = Nothing

            RENNONOR.LastActivityDateTime = Date.Now

            Try
                ' With row security on, a call without a WebUID returns before any cache lookup or
                ' query, so it never gets rows.
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    data.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return data
                End If

                If WebUID.HasValue Then
                    Dim dbUser As DAL.Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not dbUser.Success Then
                        data.Finalise(hasAccessUserName, Nothing, dbUser.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return data
                    End If
                    ' Assumes a successful lookup has at least one row; this name is passed to
                    ' every later Finalise call.
                    hasAccessUserName = dbUser.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If

                'remove outdated items
                For n = 1 To CacheItemList.Count
                    ' Expired entries go first, so an item at or past its ExpiryDateTime is never
                    ' served below.
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                'check if requested item in cache (retrieve most current version)
                ' special critera included
                For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    'use special criteria if present here
                    If cachedItem.IsMaxRows Then
                        'use special criteria if present here - also, do not allow to return MaxRows data when TOP data required
                        If GeneralHelpers.ExactMatch(Of Integer?)(cachedItem.TaxReturnID, TaxReturnID) Then
                            ' Entries are scanned newest expiry first, so the latest load wins. A
                            ' truncated entry is reused like a full one when TaxReturnID matches.
                            data = cachedItem
                            Exit For
                        Else
                            ' This could expose some recordsets which otherwise would
                            ' not be seen in their full glory; hard to see that this would be
                            ' more of a risk in these scenarios
                            Continue For
                        End If
                    End If
                    'use special criteria if present here - but allow to return MaxRows data if it exists in memory
                    If GeneralHelpers.ExactMatch(Of Integer?)(cachedItem.TaxReturnID, TaxReturnID) Then
                        'returns first match on most current item
                        data = cachedItem
                        Exit For
                    End If
                Next

                ' No cached match leaves data as the new item, whose MasterData has not been set,
                ' so it is loaded from the database.
                If data.MasterData Is Nothing Then
                    ' Two loads in the same tick would share this ID, and CacheExists would then
                    ' report False for it.
                    data.CacheItemID = Date.Now.Ticks
                    data.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_HomeHistory)
                    data.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_HomeHistory)
                    data.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_HomeHistory)

                    'Create DAL connection to SQL Server database 
                    'this accesses and fills the entire RS with info - not suitable for  large data sets
                    Dim conn As New Connection()
                    Dim SqlComm As SqlCommand
                    Dim SqlAdapter As New SqlDataAdapter()
                    Dim RS As DataTable = New DataTable()
                    Dim _ExecutionStartTicks As Long = Date.Now.Ticks

                    data.Parameters = data.SQLParameters

                    'connect to SQL Server database 
                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        End If

                        SqlComm = New SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = data.QueryTimeout,
                            .CommandText = data.ProcName
                        }

                        SqlComm.Parameters.AddRange(data.SQLParameters.ToArray)

                        SqlAdapter.SelectCommand = SqlComm
                        RS.BeginLoadData()
                        SqlAdapter.Fill(RS)
                        RS.EndLoadData()

                        'if the TOP selection is selected then I need to bring back an extra row to see if my data is being truncated
                        Dim _DALRowCount As Integer = RS.Rows.Count
                        ' For example, with MaxRows 500 and 501 rows fetched, IsMaxRows is set and
                        ' the first 500 rows are kept. If MaxRows is Nothing, the comparison is
                        ' not True and nothing is cut.
                        If _DALRowCount > data.MaxRows Then
                            data.IsMaxRows = True
                            RS = (From row In RS Take data.MaxRows.Value).CopyToDataTable
                        End If
                        data.MasterData = RS

                        ' Only a completed fill reaches Add; failures are finalised but not
                        ' cached, so the next call queries again.
                        CacheItemList.Add(data)
                        data.Finalise(hasAccessUserName, _ExecutionStartTicks, Nothing, Nothing, Nothing, False)
                    Catch ex As SqlException
                        data.Finalise(hasAccessUserName, _ExecutionStartTicks, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        data.Finalise(hasAccessUserName, _ExecutionStartTicks, Nothing, ex, Nothing, False)
                    Finally
                        If conn IsNot Nothing Then
                            conn.CloseConn()
                        End If
                        conn.Dispose()
                        SqlAdapter.Dispose()
                    End Try

                    ' A failed load is returned as it is, skipping the max-rows handler and row
                    ' filtering.
                    If Not data.Success Then
                        Return data
                    End If

                End If

                If data.IsMaxRows Then
                    ' This also runs each time a cached truncated entry is served, not only when
                    ' it is first loaded.
                    RENNONOR.HandleDALIsMaxRows?.Invoke(data)
                End If

                ' Row filtering runs on every successful path, whether the data came from the
                ' cache or the database.
                Return data.ApplyLinq(WebUID)

            Finally
                ' This runs on every return, including early ones where ShowDALHourGlass was never
                ' invoked.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

#End Region

    End Class

    Public Class CacheExpiry

    End Class

End Namespace
