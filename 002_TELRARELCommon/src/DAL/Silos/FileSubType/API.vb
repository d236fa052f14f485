' Serves file sub-type rows from the usp_GetFileSubType stored procedure through an in-memory
' cache held by each API instance. Get first handles row security and resolves the caller's
' composite user name. It then drops expired cache entries and looks for one whose keys cover the
' request. On a miss it runs the procedure, trims the result to the configured row limit, stores
' the new item and finalises it. Either way the reply comes from CacheItem.ApplyLinq, which
' filters the cached table down to the requested keys.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace DAL.Silos.FileSubType
Public Class API

  ''' <summary>
  ''' Server, database and login used to open a connection on each cache miss.
  ''' </summary>
  Private ReadOnly _appDbCredentials As AppDBCredentials

#Region "Cache Helpers"
  ''' <summary>
  ''' Entries shared by every Get call on this instance; each call first clears out the expired
  ''' ones.
  ''' </summary>
  Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "FileSubType"

  ''' <summary>
  ''' True only when exactly one cached entry has the given ID, so zero or duplicate matches both
  ''' give False.
  ''' </summary>
  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property

#End Region

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  ''' <summary>
  ''' IsTaxReturnFile defaults to False, which is also the value meaning no tax-return restriction
  ''' in the cache lookup and in ApplyLinq.
  ''' </summary>
  Public Function [Get](Optional FileSubTypeID As Integer? = Nothing, Optional IsTaxReturnFile As Boolean = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

    Dim resultItem As New CacheItem(FileSubTypeID, IsTaxReturnFile)
    resultItem.ProcName = "usp_GetFileSubType"
    resultItem.RootName = "FileSubType"
    resultItem.RootDisplayName = "FileSubType"

    Dim compositeUserName As String = Nothing

    RENNONOR.LastActivityDateTime = Date.Now

    Try

      '[Check for permission on this level] please do not remove this as it is used to generate the SQL scripting to create content access
      If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
        resultItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
        Return resultItem
      End If

      If WebUID.HasValue Then
        ' A failed user lookup finalises the result with that lookup's extended error and returns
        ' before any cache or database work.
        Dim CacheWebUser = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
        If Not CacheWebUser.Success Then
          resultItem.Finalise(compositeUserName, Nothing, CacheWebUser.ExtendedErrorMessage, Nothing, Nothing, False)
          Return resultItem
        End If
        ' The composite user name from the first row goes to every later Finalise call.
        compositeUserName = CacheWebUser.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
      End If

      ' Runs Count times, taking each item once and adding it back only if unexpired, so expired
      ' entries drop out; the default first-in first-out backing queue brings each item round
      ' once.
      For n = 1 To CacheItemList.Count
        Dim taken As CacheItem = Nothing
        If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
      Next

      ' Newest expiry first, so the freshest matching entry wins.
      Dim checkList = From item In CacheItemList Order By item.ExpiryDateTime Descending
      For Each itm In checkList
        ' A truncated entry lacks the rows beyond MaxRows, so it can only serve a request with
        ' identical keys.
        If itm.IsMaxRows Then
          If itm.FileSubTypeID.ExactMatch(FileSubTypeID) AndAlso itm.IsTaxReturnFile.ExactMatch(IsTaxReturnFile) Then
            resultItem = itm
            Exit For
          End If
        ElseIf itm.FileSubTypeID Is Nothing OrElse itm.FileSubTypeID.ExactMatch(FileSubTypeID) Then
          ' Boolean Nothing is False, so an entry fetched with False serves either flag while one
          ' fetched with True serves only True; e.g. cached (Nothing, False) answers a request for
          ' (7, True).
          If itm.IsTaxReturnFile = Nothing OrElse itm.IsTaxReturnFile = IsTaxReturnFile Then
            resultItem = itm
            Exit For
          End If
        End If
      Next

      ' Only a cache hit brings MasterData with it; the empty branch means a hit skips the
      ' database.
      If resultItem.MasterData IsNot Nothing Then

      Else

        ' Creation ticks become the entry ID that CacheExists looks up.
        resultItem.CacheItemID = Date.Now.Ticks
        ' Timeout, cache lifetime and row limit are read per procedure from the data layer.
        resultItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetFileSubType)
        resultItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetFileSubType)
        resultItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetFileSubType)

        Dim Connection As New Framework.Connection
        Dim SqlCommand As SqlClient.SqlCommand
        Dim SqlDataAdapter As New SqlClient.SqlDataAdapter
        Dim DataTable As New DataTable
        Dim DataReaderTimer As Long = Date.Now.Ticks

        resultItem.Parameters = resultItem.SQLParameters

        Try
          RENNONOR.ShowDALHourGlass?.Invoke()

          ' A failed open becomes an exception so the general Catch below finalises the item with
          ' the connection error.
          If Not Connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(Connection.ConnectionError)
          End If

          SqlCommand = New SqlClient.SqlCommand With {.Connection = Connection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = resultItem.QueryTimeout, .CommandText = resultItem.ProcName}
          ' SQLParameters builds a fresh list on each read, so these objects are separate from the
          ' ones stored in Parameters above.
          SqlCommand.Parameters.AddRange(resultItem.SQLParameters.ToArray)
          SqlDataAdapter.SelectCommand = SqlCommand

          DataTable.BeginLoadData()
          SqlDataAdapter.Fill(DataTable)
          DataTable.EndLoadData()

          Dim RowsCount As Integer = DataTable.Rows.Count
          ' If MaxRows is Nothing the comparison yields Nothing and no trimming happens. Example:
          ' MaxRows 500 with 620 rows returned keeps the first 500 and sets IsMaxRows, which
          ' limits later reuse to exact key matches.
          If RowsCount > resultItem.MaxRows Then
            resultItem.IsMaxRows = True
            DataTable = DataTable.AsEnumerable.Take(resultItem.MaxRows.Value).CopyToDataTable
          End If

          resultItem.MasterData = DataTable

          ' Only successful fetches reach the cache; failures in the Catch blocks are finalised
          ' but never added.
          CacheItemList.Add(resultItem)
          resultItem.Finalise(compositeUserName, DataReaderTimer, Nothing, Nothing, Nothing, False)

        Catch sqlEx As SqlClient.SqlException
          resultItem.Finalise(compositeUserName, DataReaderTimer, Nothing, Nothing, sqlEx, False)
        Catch ex As Exception
          resultItem.Finalise(compositeUserName, DataReaderTimer, Nothing, ex, Nothing, False)
        Finally
          If Connection IsNot Nothing Then Connection.CloseConn()
          Connection.Dispose()
          SqlDataAdapter.Dispose()
        End Try

        ' A failed fetch returns its unfiltered item with the error details.
        If Not resultItem.Success Then Return resultItem

      End If

      ' Fires whether the truncated data came from the cache or the database.
      If resultItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(resultItem)

      ' Callers receive a filtered copy, not the cached entry itself.
      Return resultItem.ApplyLinq(FileSubTypeID, IsTaxReturnFile)

    Finally
      ' Runs on every exit path, including the early returns made before the hourglass was shown.
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try

  End Function

End Class
End Namespace
