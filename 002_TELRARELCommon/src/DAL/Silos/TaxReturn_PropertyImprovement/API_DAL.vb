' Reads tax-return property-improvement rows for an optional TaxReturnID through a stored
' procedure, caches them per API instance and returns a row-security-filtered copy. API.Get first
' rejects calls without a WebUID when row security is on and resolves the user name. It then
' prunes expired cache entries and reuses the newest entry with a matching TaxReturnID, or fetches
' and caps the rows. It passes the entry to CacheItem.ApplyLinq, which returns a new CacheItem.
' The cache lives in CacheItemList, so entries persist only as long as the API instance.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Silos.DBUser_DALSecurity
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_PropertyImprovement
  Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxReturn_PropertyImprovement"
    ''' <summary>
    ''' Counts entries whose CacheItemID equals the tick-based id and reports True only for exactly
    ''' one.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        'Returns if an existing cache item exists
        CacheExists = CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property
    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub
    ''' <summary>
    ''' Every exit, early or not, passes through the outer Finally that hides the hourglass.
    ''' </summary>
    Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem
      Dim cacheItem As New CacheItem(TaxReturnID) With {
                .ProcName = "usp_GetTaxReturn_PropertyImprovement",
                .RootName = "TaxReturn_PropertyImprovement",
                .RootDisplayName = "TDO"
            }
      Dim UserName As String = Nothing
      RENNONOR.LastActivityDateTime = Date.Now
      Try
        'RowSecurity
        If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
          'No data returned if RowSecurity is on and WebUID is not populated.
          cacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return cacheItem
        ElseIf WebUID IsNot Nothing Then
          ' When the user lookup fails, its extended error message is finalised into the result;
          ' otherwise the first row supplies COMPOSITEUSERNAME.
          Dim dbUserResult As TELRAREL.Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
          If Not dbUserResult.Success Then
            cacheItem.Finalise(UserName, Nothing, dbUserResult.ExtendedErrorMessage, Nothing, Nothing, False)
            Return cacheItem
          Else
            UserName = dbUserResult.Data.Rows.Item(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
          End If
        End If
        'Cleanup cache of expired data
        For n = 1 To CacheItemList.Count
          ' Removes one entry per pass and puts it back only if it is still unexpired; the count
          ' is taken once, so each starting entry is tested once.
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
        Next
        'Find first matching cacheItem where all populated params match
        For Each item In CacheItemList.OrderByDescending(Function(item1) item1.ExpiryDateTime)
          ' The newest entry by expiry whose TaxReturnID passes ExactMatch is reused.
          If item.IsMaxRows Then
            If item.TaxReturnID.ExactMatch(TaxReturnID) Then
              cacheItem = item
              Exit For
            End If
          Else
            If item.TaxReturnID.ExactMatch(TaxReturnID) Then
              cacheItem = item
              Exit For
            End If
          End If
        Next
        'Data retrieval, if not found in cache
        If cacheItem.MasterData Is Nothing Then
          ' Reached only when no cached entry matched; this tick value becomes the id that
          ' CacheExists searches for.
          cacheItem.CacheItemID = Date.Now.Ticks
          ' Per-procedure timeout, cache lifetime and row cap, keyed by the DBProcData enum value.
          cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_PropertyImprovement)
          cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_PropertyImprovement)
          cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_PropertyImprovement)
          Dim MyConnector As New Connection
          Dim da As New SqlDataAdapter
          Dim MyComm As SqlCommand
          Dim dt As New DataTable
          Dim StartTicks As Long = Date.Now.Ticks
          cacheItem.Parameters = cacheItem.SQLParameters
          Try
            RENNONOR.ShowDALHourGlass?.Invoke()
            ' Turning a failed open into an exception routes it to the general Catch with the
            ' connection error text.
            If Not MyConnector.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(MyConnector.ConnectionError)
            End If
            MyComm = New SqlCommand() With {
                              .Connection = MyConnector.Conn,
                              .CommandType = CommandType.StoredProcedure,
                              .CommandTimeout = cacheItem.QueryTimeout,
                              .CommandText = cacheItem.ProcName
                               }
            MyComm.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
            da.SelectCommand = MyComm
            ' Load mode turns off notifications, index maintenance and constraint checks during
            ' the fill.
            dt.BeginLoadData()
            da.Fill(dt)
            dt.EndLoadData()
            Dim NoOfRowsReturned As Integer = dt.Rows.Count
            ' For example, with MaxRows 100 and 130 rows returned, IsMaxRows is set and 100 rows
            ' are kept.
            If NoOfRowsreturned > cacheItem.MaxRows Then
              cacheItem.IsMaxRows = True
              dt = dt.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable
            End If
            cacheItem.MasterData = dt
            ' Stored only after a successful fill, so errors never enter the cache.
            CacheItemList.Add(cacheItem)
            cacheItem.Finalise(UserName, StartTicks, Nothing, Nothing, Nothing, False)
          Catch ex As SqlException
            ' SqlException fills the fifth Finalise argument and any other exception the fourth.
            cacheItem.Finalise(UserName, StartTicks, Nothing, Nothing, ex, False)
          Catch ex As Exception
            cacheItem.Finalise(UserName, StartTicks, Nothing, ex, Nothing, False)
          Finally
            MyConnector?.CloseConn()
            MyConnector.Dispose()
            da.Dispose()
          End Try
          ' Failed fetches return unfiltered, before ApplyLinq could touch an unloaded table.
          If Not cacheItem.Success Then
            Return cacheItem
          End If
        End If
        If cacheItem.IsMaxRows Then
          ' Because IsMaxRows lives on the entry, a capped cached result triggers the handler
          ' again on each reuse.
          RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
        End If
        Return cacheItem.ApplyLinq(WebUID:=WebUID)
      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try
    End Function
  End Class
  Public Class CacheExpiry
  End Class
  Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem
    Public Property TaxReturnID As Integer?
    Public Overloads ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Return New List(Of SqlParameter) From {
                    CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
                }
      End Get
    End Property
    Public Overloads ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        LinqParameters = New List(Of SqlParameter)
        LinqParameters.AddRange(SQLParameters)
      End Get
    End Property
    Public Sub New()
    End Sub
    Public Sub New(TaxReturnID As Integer?)
      Me.TaxReturnID = TaxReturnID
    End Sub
    ''' <summary>
    ''' Returns a new CacheItem with copied metadata and a separate table rather than the cached
    ''' one.
    ''' </summary>
    Public Function ApplyLinq(WebUID As Integer?) As CacheItem
      Dim _WebUID As Integer? = WebUID
      'Note - keep all following lines prior to masterdata Linq processing as it uses the parameters prior to any parameter specific change in logic

      Dim tmpCacheItem As New CacheItem(TaxReturnID) With {
                .CacheItemID = CacheItemID,
                .CacheExpiryMins = CacheExpiryMins,
                .ExpiryDateTime = ExpiryDateTime,
                .ProcName = ProcName,
                .RootName = RootName,
                .RootDisplayName = RootDisplayName,
                .IsMaxRows = IsMaxRows
            }
      'Apply any whitelisting
      Dim LinkedClientIDs As New List(Of Integer?)
      ' Linked client ids come from RowSecurity only when a WebUID is supplied.
      If _WebUID IsNot Nothing Then
        LinkedClientIDs = RENNONOR.DataLayer.RowSecurity _
                                    .Get(Nothing, _WebUID, False, True) _
                                    .Data _
                                    .DistinctValues(Of Integer?)(RowSecurity.Fields.CLIENTID)
      End If

      Dim query As IEnumerable(Of DataRow)
      'CLIENT BASED RS?
      If _WebUID IsNot Nothing Then
        Try
          ' Rows with a null CLIENTID always pass; other rows pass only if their CLIENTID is a
          ' linked id. For example, linked {3} keeps CLIENTID 3 and null and drops 4.
          query = From row In MasterData
                  Where (If(_WebUID IsNot Nothing, If(row.Field(Of Integer?)(Fields.CLIENTID), Nothing), Nothing) Is Nothing _
                         OrElse LinkedClientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID)))
                  Select row
        Catch ex As Exception
          Throw New Exception(message:="Linq filtering exception for TaxReturn_PropertyImprovement", innerException:=ex)
        End Try
        ' An empty match uses Clone because CopyToDataTable throws on an empty sequence; the
        ' caller still gets the column layout.
        If query IsNot Nothing AndAlso query.Count > 0 Then
          tmpCacheItem.MasterData = query.CopyToDataTable
        Else
          'Ensure that we always return the data table structure, even if empty:
          tmpCacheItem.MasterData = MasterData.Clone
        End If
      Else
        'Ensure that we always return the data table structure, even if empty:
        tmpCacheItem.MasterData = MasterData.Copy
      End If
      Return tmpCacheItem
    End Function
  End Class
End Namespace
