' Reads nationality types through the usp_GetNationalityType stored procedure and keeps each
' result in an in-memory cache, so repeat requests skip the database. API.Get checks row security
' and the web user, drops expired entries, and looks for a cached CacheItem that can serve the
' requested ID. Only on a miss does it fill a DataTable, trim it to the configured row limit and
' add it to CacheItemList. A successful answer then goes through CacheItem.ApplyLinq, which
' filters the cached table by ID into a new CacheItem, so the caller gets a fresh table rather
' than the cached one.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports System.Data
Imports TELRAREL.Common.Helpers
Namespace DAL.Silos.NationalityType
''' <summary>
''' Column names of the result set, used by ApplyLinq to read the ID column of each row.
''' </summary>
Public Module Fields
   Public NATIONALITYTYPEID As String = "NATIONALITYTYPEID"
   Public NATIONALITYTYPENAME As String = "NATIONALITYTYPENAME"
   Public ISAMERICAN As String = "ISAMERICAN"
   Public ISOTHER As String = "ISOTHER"
   
End Module
Public Class CacheExpiry
End Class
Public Class API
   Private ReadOnly _appDbCredentials As AppDBCredentials

   ''' <summary>
   ''' Shared by every Get call on this instance; entries are taken out and put back during the
   ''' expiry sweep, so order in the collection changes over time.
   ''' </summary>
   Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
   Friend Property CacheName As String = "NationalityType"
   Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
   End Sub
   Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
         ' Requires exactly one match, so it is False both when the ID is absent and if two
         ' entries ever shared an ID; IDs are taken from Date.Now.Ticks when an entry is created.
         Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
   End Property
   ''' <summary>
   ''' With row security on, a WebUID is required; without one the item is finalised with no data
   ''' and returned before the cache or database is touched.
   ''' </summary>
   Public Function [Get](Optional NationalityTypeID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem
      Dim cacheItemVersion As New CacheItem(NationalityTypeID)
      cacheItemVersion.ProcName = "usp_GetNationalityType"
      cacheItemVersion.RootName = "NationalityType"
      cacheItemVersion.RootDisplayName = "NationalityType"

      Dim user As String = Nothing

      ' Set before any early return, so even a refused request counts as activity.
      RENNONOR.LastActivityDateTime = Date.Now

      Try

         If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
            cacheItemVersion.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
            Return cacheItemVersion
         End If

         If WebUID.HasValue Then
            Dim webUserProcResult = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
            If Not webUserProcResult.Success Then
               cacheItemVersion.Finalise(user, Nothing, webUserProcResult.ExtendedErrorMessage, Nothing, Nothing, False)
               Return cacheItemVersion
            Else
               ' Takes the name from the first row only; a successful lookup is assumed to return
               ' at least one row.
               user = webUserProcResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If
         End If

         ' Runs Count times, taking one entry each pass and re-adding only unexpired ones; the
         ' default backing queue puts re-added entries at the back, so each entry is checked once.
         ' Example: three entries, one expired, leave two.
         For n = 1 To CacheItemList.Count
            Dim taken As CacheItem = Nothing
            If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
         Next

         ' Newest expiry first, so when several entries qualify the most recently loaded one wins.
         For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
            ' A truncated entry holds only part of its rows, so it can serve only a request whose
            ' ID passes ExactMatch against the ID it was loaded with.
            If cachedItem.IsMaxRows Then
               If ExactMatch(cachedItem.NationalityTypeID, NationalityTypeID) Then
                  cacheItemVersion = cachedItem
                  Exit For
               End If
            Else
               ' A complete entry loaded with no ID holds every row, so it can serve any ID;
               ' ApplyLinq later narrows it.
               If Not cachedItem.NationalityTypeID.HasValue OrElse ExactMatch(cachedItem.NationalityTypeID, NationalityTypeID)
                  cacheItemVersion = cachedItem
                  Exit For
               End If
            End If
         Next

         ' MasterData is still Nothing only when no cached entry was picked, meaning a fresh query
         ' is needed.
         If cacheItemVersion.MasterData Is Nothing Then
            cacheItemVersion.CacheItemID = Date.Now.Ticks
            cacheItemVersion.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetNationalityType)
            cacheItemVersion.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetNationalityType)
            cacheItemVersion.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetNationalityType)
            Dim conn As New Connection
            Dim cmd As SqlCommand
            Dim da As New SqlDataAdapter
            Dim dt As New DataTable
            Dim queryStart As Long = Date.Now.Ticks
            cacheItemVersion.Parameters = cacheItemVersion.SQLParameters

            Try
               RENNONOR.ShowDALHourGlass?.Invoke()
               If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
               cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheItemVersion.QueryTimeout, .CommandText = cacheItemVersion.ProcName}

               cmd.Parameters.AddRange(cacheItemVersion.SQLParameters.ToArray)

               da.SelectCommand = cmd

               dt.BeginLoadData()
               da.Fill(dt)
               dt.EndLoadData()

               Dim rowCount As Integer = dt.Rows.Count
               ' Example: with MaxRows 500 and 620 rows returned, IsMaxRows is set and only the
               ' first 500 rows are kept and cached.
               If rowCount > cacheItemVersion.MaxRows Then
                  cacheItemVersion.IsMaxRows = True
                  dt = dt.AsEnumerable.Take(cacheItemVersion.MaxRows).CopyToDataTable
               End If

               cacheItemVersion.MasterData = dt

               ' Added before Finalise, so a cached entry exists even if Finalise itself throws; a
               ' failed Fill skips this line and nothing is cached.
               CacheItemList.Add(cacheItemVersion)

               cacheItemVersion.Finalise(user, queryStart, Nothing, Nothing, Nothing, False)

            Catch ex2 As SqlException
               ' SQL errors and other errors go to different Finalise arguments, letting the
               ' result report them apart.
               cacheItemVersion.Finalise(user, queryStart, Nothing, Nothing, ex2, False)

            Catch ex1 As Exception
               cacheItemVersion.Finalise(user, queryStart, Nothing, ex1, Nothing, False)

            Finally
               conn?.CloseConn()
               conn.Dispose()
               da.Dispose()

            End Try

            ' Failed results are returned as is, without the max-rows handler or filtering.
            If Not cacheItemVersion.Success Then Return cacheItemVersion

         End If

         If cacheItemVersion.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItemVersion)

         ' Filtering happens here for both cache hits and fresh loads, so a full cached list
         ' answers a single-ID request.
         Return cacheItemVersion.ApplyLinq(NationalityTypeID)

      Finally
         ' Runs on every path, including the early returns, so the hourglass is always hidden.
         RENNONOR.HideDALHourGlass?.Invoke()

      End Try

   End Function

End Class

''' <summary>
''' One cached query result: the ID it was requested with plus the data and metadata held by the
''' base class.
''' </summary>
Public Class CacheItem
   Inherits Framework.CacheItem

   Public Property NationalityTypeID As Integer?

   ''' <summary>
   ''' Built anew on each read from the current NationalityTypeID, so a Nothing ID is sent as the
   ''' parameter value and the query returns all rows.
   ''' </summary>
   Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
         Return New List(Of SqlParameter) From {
            CreateParameter("NationalityTypeID", SqlDbType.Int, ParameterDirection.Input, NationalityTypeID)
         }
      End Get
   End Property

   Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
         Dim linqParametersVar As New List(Of SqlParameter)
         linqParametersVar.AddRange(SQLParameters)
         Return linqParametersVar
      End Get
   End Property

   Public Sub New()
   End Sub

   Public Sub New(NationalityTypeID As Integer?)
      Me.NationalityTypeID = NationalityTypeID
   End Sub

   ''' <summary>
   ''' Returns a new item carrying the requested ID and the source's cache metadata; the source item
   ''' and its table are left unchanged.
   ''' </summary>
   Public Function ApplyLinq(NationalityTypeID As Integer?) As CacheItem
      Dim filteredItem As New CacheItem(Me.NationalityTypeID) With {.NationalityTypeID = NationalityTypeID,
                .CacheItemID = CacheItemID,
                .CacheExpiryMins = CacheExpiryMins,
                .ExpiryDateTime = ExpiryDateTime,
                .ProcName = ProcName,
                .RootName = RootName,
                .RootDisplayName = RootDisplayName,
                .IsMaxRows = IsMaxRows
            }

      If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
         Dim theCollection As IEnumerable(Of DataRow)

         Try
               ' A Nothing ID keeps every row; otherwise only rows whose NATIONALITYTYPEID equals
               ' it. Example: a full cached list of five rows asked for ID 3 yields the single
               ' matching row.
               theCollection =
                    From row In MasterData.AsEnumerable
                    Where (filteredItem.NationalityTypeID Is Nothing OrElse (filteredItem.NationalityTypeID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.NATIONALITYTYPEID) = filteredItem.NationalityTypeID))
                    Select row

         Catch ex As Exception
            Throw New Exception("Linq filtering exception for NationalityType", ex)

         End Try

         If theCollection IsNot Nothing AndAlso theCollection.Count > 0 Then
            filteredItem.MasterData = theCollection.CopyToDataTable
         Else
            ' With no matching rows, Clone gives an empty table with the same columns, so callers
            ' always get a usable schema.
            filteredItem.MasterData = MasterData.Clone
         End If

      Else
         ' Copy duplicates schema and rows, keeping the cached table separate from what the caller
         ' receives.
         filteredItem.MasterData = MasterData.Copy
      End If

      Return filteredItem

   End Function

End Class
End Namespace
