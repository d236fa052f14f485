' Serves tax return type rows through an in-memory cache and runs the save and delete stored
' procedures for them. Get first drops expired entries from the shared CacheItemList. It then
' reuses the entry with the latest expiry, or runs usp_GetTaxReturnType, trims the rows to the
' configured maximum and adds the result to the list. Save and Delete each open their own
' connection, run one procedure, record the outcome on a ProcResult and expire related caches in
' their Finally blocks. Every public method stamps RENNONOR.LastActivityDateTime and invokes
' HideDALHourGlass in an outer Finally.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TaxReturnType

  Public Class API

    ''' <summary>
    ''' Supplies the server, database, user name and password for every connection opened in this
    ''' class.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Holds the cached query results for this instance; Get both prunes it and appends to it.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "TaxReturnType"

    Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' True only when exactly one entry has this ID; two entries sharing an ID also give False.
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    'Get
    Public Function [Get]() As CacheItem
      Dim ci As New CacheItem With {.ProcName = "usp_GetTaxReturnType", .RootName = "TaxReturnType", .RootDisplayName = "TaxReturnType"}
      Dim errorMessage As String = Nothing
      RENNONOR.LastActivityDateTime = Date.Now
      Try
        ' The count is read once at the start, so each existing entry is taken once. An entry is
        ' put back only while its expiry is still in the future, which removes the expired ones.
        ' If TryTake fails, AndAlso stops before taken is touched.
        For n = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
        Next
        ' Takes the entry with the latest expiry, if any remains. When the list is empty, ci stays
        ' the template built above, so the check below decides whether to query.
        For Each item In CacheItemList.OrderByDescending(Function(cacheItem) cacheItem.ExpiryDateTime)
          ci = item
          Exit For
        Next
        If ci.MasterData Is Nothing Then
          ' The current tick count becomes the ID that CacheExists looks up.
          ci.CacheItemID = Date.Now.Ticks
          ci.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetTaxReturnType)
          ci.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetTaxReturnType)
          ci.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetTaxReturnType)
          Dim cn As New Connection
          Dim sc As SqlCommand
          Dim da As New SqlDataAdapter
          Dim dt As New DataTable
          Dim timeStart = Date.Now.Ticks
          ci.Parameters = ci.SQLParameters
          Try
            RENNONOR.ShowDALHourGlass?.Invoke()
            If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(cn.ConnectionError)
            sc = New SqlCommand With {.Connection = cn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = ci.QueryTimeout, .CommandText = ci.ProcName}
            sc.Parameters.AddRange(ci.SQLParameters.ToArray)
            da.SelectCommand = sc
            dt.BeginLoadData()
            da.Fill(dt)
            dt.EndLoadData()
            ' When MaxRows has no value, the comparison yields Nothing, which If treats as False,
            ' so no rows are cut. For example, 250 rows with MaxRows 200 keeps the first 200 in
            ' fill order and sets IsMaxRows.
            If dt.Rows.Count > ci.MaxRows Then
              ci.IsMaxRows = True
              dt = dt.AsEnumerable.Take(ci.MaxRows.Value).CopyToDataTable
            End If
            ci.MasterData = dt
            ' The entry is added to the cache only after a successful fill; a failed query is
            ' never cached.
            CacheItemList.Add(ci)
            ci.Finalise(errorMessage, timeStart, Nothing, Nothing, Nothing, False)
          Catch sqlEx As SqlException
            ci.Finalise(errorMessage, timeStart, Nothing, Nothing, sqlEx, False)
          Catch ex As Exception
            ci.Finalise(errorMessage, timeStart, Nothing, ex, Nothing, False)
          Finally
            ' The connection and adapter are released whether the query succeeded or threw.
            cn?.CloseConn()
            cn.Dispose()
            da.Dispose()
          End Try
          ' A failed query returns here, skipping the max-rows handler, while the outer Finally
          ' still runs.
          If Not ci.Success Then Return ci
        End If
        ' IsMaxRows stays on the cached entry, so later cache hits raise this handler again.
        If ci.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(ci)
        Return ci
      Finally
        ' Runs on cache hits too, even though ShowDALHourGlass was only invoked on the query path.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try
    End Function

    'Save
    Public Function Save(TaxReturnTypeID As Integer?, TaxReturnTypeName As String) As ProcResult
      Dim parameters As New List(Of SqlParameter)
      Dim errorMessage As String = Nothing
      RENNONOR.LastActivityDateTime = Date.Now
      Try

        ' InputOutput lets the procedure write an ID back, which is read after ExecuteNonQuery.
        parameters.Add(ParameterHelper.CreateParameter("TaxReturnTypeID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnTypeID))
        parameters.Add(ParameterHelper.CreateParameter("TaxReturnTypeName", SqlDbType.VarChar, ParameterDirection.Input, TaxReturnTypeName))

        Dim pr As New ProcResult With {.ProcName = "usp_SaveTaxReturnType", .RootName = "TaxReturnType", .Parameters = parameters, .ProcType = Enums.ProcType.SAVE}

        RENNONOR.ShowDALHourGlass?.Invoke()

        Dim cn As New Connection
        Dim sc As SqlCommand
        Dim timeStart = Date.Now.Ticks
        Try
          If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(cn.ConnectionError)
          sc = New SqlCommand With {.Connection = cn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveTaxReturnType), .CommandText = pr.ProcName}
          sc.Parameters.AddRange(parameters.ToArray)
          sc.ExecuteNonQuery()
          ' An empty output raises a general exception, so the second Catch finalises pr with this
          ' message.
          If sc.Parameters("@TaxReturnTypeID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TaxReturnTypeID")
          pr.ReturnValue = DirectCast(sc.Parameters("@TaxReturnTypeID").Value, Integer?)
          ' Only non-web runs record the save against usp_SaveTaxReturnType.
          If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveTaxReturnType)
          pr.Finalise(errorMessage, timeStart, Nothing, Nothing, Nothing, False)
        Catch sqlEx As SqlException
          pr.Finalise(errorMessage, timeStart, Nothing, Nothing, sqlEx, False)
        Catch ex As Exception
          pr.Finalise(errorMessage, timeStart, Nothing, ex, Nothing, False)
        Finally
          ' Related caches are expired even when the save failed, because this runs in Finally.
          CacheExpiry.ExpireSaveRelatedCache()
          cn?.CloseConn()
          cn.Dispose()
        End Try
        Return pr
      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try
    End Function
    'Delete
    Public Function Delete(TaxReturnTypeID As Integer?) As ProcResult
      Dim parameters As New List(Of SqlParameter)
      Dim errorMessage As String = Nothing
      RENNONOR.LastActivityDateTime = Date.Now
      Try

        parameters.Add(ParameterHelper.CreateParameter("TaxReturnTypeID", SqlDbType.Int, ParameterDirection.Input, TaxReturnTypeID))

        Dim pr As New ProcResult With {.ProcName = "usp_DeleteTaxReturnType", .RootName = "TaxReturnType", .Parameters = parameters, .ProcType = Enums.ProcType.DELETE}

        RENNONOR.ShowDALHourGlass?.Invoke()

        Dim cn As New Connection
        Dim sc As SqlCommand
        Dim timeStart = Date.Now.Ticks
        Try
          If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(cn.ConnectionError)
          sc = New SqlCommand With {.Connection = cn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_DeleteTaxReturnType), .CommandText = pr.ProcName}
          sc.Parameters.AddRange(parameters.ToArray)
          sc.ExecuteNonQuery()
          ' As in Save, only non-web runs record this delete for usp_DeleteTaxReturnType.
          If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_DeleteTaxReturnType)
          pr.Finalise(errorMessage, timeStart, Nothing, Nothing, Nothing, False)
        Catch sqlEx As SqlException
          pr.Finalise(errorMessage, timeStart, Nothing, Nothing, sqlEx, False)
        Catch ex As Exception
          pr.Finalise(errorMessage, timeStart, Nothing, ex, Nothing, False)
        Finally
          ' Runs whether or not the delete succeeded, before the connection is closed.
          CacheExpiry.ExpireDeleteRelatedCache()
          cn?.CloseConn()
          cn.Dispose()
        End Try
        Return pr
      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try
    End Function
  End Class
End Namespace
