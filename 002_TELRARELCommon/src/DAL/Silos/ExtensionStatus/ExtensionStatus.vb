' Serves extension-status rows through the same cache-then-database pattern as
' ExpenseType_ByTaxProperty, backed by usp_GetExtensionStatus. Get purges expired entries, looks
' for a cached CacheItem to reuse, and on a miss loads the procedure result, trims it to the row
' limit and caches it. Here an untrimmed cached item loaded without an ExtensionStatusID also
' satisfies requests for a specific ID. For that reason every result passes through
' CacheItem.ApplyLinq, which returns a separate item filtered in memory to the requested ID.
Imports SqlClient = Microsoft.Data.SqlClient

Namespace DAL.Silos.ExtensionStatus


  Public Class API
    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ExtensionStatus"

    Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub
    ''' <summary>
    ''' True only when exactly one cached item has this ID; duplicates read as absent.
    ''' </summary>
    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Function [Get](
Optional ByVal ExtensionStatusID As Integer? = Nothing) As CacheItem

      Dim u As New CacheItem(ExtensionStatusID)

      'Proc info
      u.ProcName = "usp_GetExtensionStatus"
      u.RootName = "ExtensionStatus"
      u.RootDisplayName = "ExtensionStatus"

      'Get data from source (DB, memory or file)
      Dim exception As String = Nothing

      TELRAREL.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

      Try
        'Expire all data in memory
        For n = 1 To CacheItemList.Count
          ' The count is read once and the underlying queue is first-in first-out, so each item is
          ' visited once and only unexpired ones are re-added.
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
        Next


        'Use memory identical match
        For Each item In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
          ' A trimmed result may lack rows, so it is reused only on an exact ExtensionStatusID
          ' match.
          If item.IsMaxRows Then
            If Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(item.ExtensionStatusID, ExtensionStatusID) Then Continue For
            u = item
            Exit For
          Else
            ' An untrimmed item cached with no ID holds the full list and answers any request,
            ' leaving ApplyLinq to narrow it; for example, a five-status list cached earlier
            ' serves Get(3) without a database call.
            If Not item.ExtensionStatusID.HasValue OrElse TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(item.ExtensionStatusID, ExtensionStatusID) Then
              u = item
              Exit For
            End If
          End If
        Next


        'Get data from the DB
        If u.MasterData Is Nothing Then
          ' The creation time in ticks becomes the item's ID for CacheExists.
          u.CacheItemID = DateTime.Now.Ticks
          u.QueryTimeout = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetExtensionStatus)
          u.CacheExpiryMins = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetExtensionStatus)
          u.MaxRows = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetExtensionStatus)

          Dim conn As New DAL.Framework.Connection
          Dim cmd As SqlClient.SqlCommand
          Dim da As New SqlClient.SqlDataAdapter
          Dim dt As New DataTable
          Dim startTime As Long = DateTime.Now.Ticks

          u.Parameters = u.SQLParameters

          Try
            TELRAREL.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

            ' A failed open becomes an exception so Finalise records it through the generic Catch.
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(conn.ConnectionError)
            End If
            cmd = New SqlClient.SqlCommand
            With cmd
              .Connection = conn.Conn
              .CommandType = CommandType.StoredProcedure
              .CommandTimeout = u.QueryTimeout
              .CommandText = u.ProcName
            End With
            cmd.Parameters.AddRange(u.SQLParameters.ToArray)
            da.SelectCommand = cmd

            'Call the DB
            dt.BeginLoadData()
            da.Fill(dt)
            dt.EndLoadData()
            ' Example: with MaxRows 50 and 80 rows, the first 50 are kept and IsMaxRows is set;
            ' with no MaxRows value the nullable comparison is not True and no trimming happens.
            If dt.Rows.Count > u.MaxRows Then
              u.IsMaxRows = True
              dt = dt.AsEnumerable().Take(u.MaxRows.Value).CopyToDataTable()
            End If
            u.MasterData = dt
            ' Reached only after a successful fill, so failures are never cached.
            CacheItemList.Add(u)

            u.Finalise(exception, startTime, Nothing, Nothing, Nothing, False)
          Catch ex As SqlClient.SqlException
            u.Finalise(exception, startTime, Nothing, Nothing, ex, False)
          Catch ex As Exception
            u.Finalise(exception, startTime, Nothing, ex, Nothing, False)
          Finally
            If conn IsNot Nothing Then conn.CloseConn()
            conn.Dispose()
            da.Dispose()
          End Try

          ' A failed load returns unfiltered and uncached, so the next call retries the database.
          If Not u.Success Then Return u
        End If


        ' The handler receives the cached item itself, before ApplyLinq filters it.
        If u.IsMaxRows Then
          TELRAREL.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(u)
        End If
        'Return data
        Return u.ApplyLinq(ExtensionStatusID)

      Finally
        TELRAREL.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
      End Try
    End Function

  End Class

  Public Class CacheExpiry
  End Class

  Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    Public Property ExtensionStatusID As Integer?

    Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)

      Get
        Return New List(Of SqlClient.SqlParameter) From {
         Helpers.ParameterHelper.CreateParameter("ExtensionStatusID", SqlDbType.Int, ParameterDirection.Input, ExtensionStatusID)}
        ' OUTPUT parameters not required
      End Get
    End Property

    Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
      Get
        Dim p As New List(Of SqlClient.SqlParameter)
        p.AddRange(SQLParameters)
        Return p
      End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(
    ExtensionStatusID As Integer?)
      Me.ExtensionStatusID = ExtensionStatusID
    End Sub
    Public Function ApplyLinq(
     ExtensionStatusID As Integer?) As CacheItem
      ' The constructor takes the cached ID, but the initializer then overwrites it with the
      ' requested one, so the returned item carries the caller's key along with the cached
      ' metadata. MasterData is always assigned a new table, which leaves the cached one
      ' untouched.
      Dim u As New CacheItem(Me.ExtensionStatusID) With {
         .ExtensionStatusID = ExtensionStatusID,
         .CacheItemID = Me.CacheItemID,
         .CacheExpiryMins = Me.CacheExpiryMins,
         .ExpiryDateTime = Me.ExpiryDateTime,
         .ProcName = Me.ProcName,
         .RootName = Me.RootName,
         .RootDisplayName = Me.RootDisplayName,
         .IsMaxRows = Me.IsMaxRows
      }
      'no parameters sent to DB, so filter cache
      If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
        ' LinqParameters always holds the single ExtensionStatusID parameter, so this filtering
        ' branch is the one taken.
        Dim rows As IEnumerable(Of DataRow)
        Try
          ' A Nothing request keeps every row; otherwise only rows whose EXTENSIONSTATUSID equals
          ' the requested ID are kept.
          rows = From row In Me.MasterData
                 Where u.ExtensionStatusID Is Nothing OrElse
                       (u.ExtensionStatusID.HasValue AndAlso row.Field(Of Integer?)(Fields.EXTENSIONSTATUSID) = u.ExtensionStatusID)
                 Select row
        Catch e As Exception
          Throw New Exception("Linq filtering exception for ExtensionStatus", e)
        End Try

        ' CopyToDataTable cannot build a table from an empty sequence, so no match falls back to
        ' Clone, an empty table with the same columns; for example, Get(99) against the five-row
        ' list yields zero rows rather than an error.
        If rows IsNot Nothing AndAlso rows.Count > 0 Then
          u.MasterData = rows.CopyToDataTable
        Else
          u.MasterData = Me.MasterData.Clone
        End If
      Else
        ' A full copy, so later changes to the returned table do not reach the cache.
        u.MasterData = Me.MasterData.Copy
      End If
      Return u
    End Function
  End Class

  ''' <summary>
  ''' Column names of the procedure's result set; EXTENSIONSTATUSID is the column ApplyLinq filters
  ''' on.
  ''' </summary>
  Public Module Fields
    Public EXTENSIONSTATUSID As String = "EXTENSIONSTATUSID"
    Public EXTENSIONSTATUSNAME As String = "EXTENSIONSTATUSNAME"
    Public ISFILED As String = "ISFILED"

  End Module


End Namespace
