' Reads offices through usp_GetOffice with the same in-memory caching pattern, and saves an office
' through usp_SaveOffice. Get sweeps expired entries from CacheItemList, reuses a cached CacheItem
' only when its office ID passes ExactMatch against the request, and otherwise runs the procedure,
' trims the rows to the configured maximum and caches the result. Unlike a filtered read, Get
' hands back the cached object itself. Save sends every office field as a parameter, reads the
' office ID back from the InputOutput parameter into the ProcResult, and always triggers related
' cache expiry afterwards.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports System.Data
Imports TELRAREL.Common.Helpers
Namespace DAL.Silos.Office
Public Class API
   Private ReadOnly _appDbCredentials As AppDBCredentials

   ''' <summary>
   ''' Shared by all Get calls on this instance; entries are removed and re-added during the expiry
   ''' sweep.
   ''' </summary>
   Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
   Friend Property CacheName As String = "Office"
   Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
   End Sub
   ''' <summary>
   ''' True only when exactly one entry has this ID, so both a missing ID and a duplicate give
   ''' False.
   ''' </summary>
   Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
         Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
   End Property
   ''' <summary>
   ''' No web user is resolved here, so Finalise always receives Nothing for the user.
   ''' </summary>
   Public Function [Get](Optional OfficeID As Integer? = Nothing) As CacheItem
      Dim cacheItemVersion As New CacheItem(OfficeID)
      cacheItemVersion.ProcName = "usp_GetOffice"
      cacheItemVersion.RootName = "Office"
      cacheItemVersion.RootDisplayName = "Office"

      Dim user As String = Nothing

      RENNONOR.LastActivityDateTime = Date.Now

      Try

         ' Each pass takes one entry and re-adds it only if still unexpired; re-added entries go
         ' to the back of the default queue, so every entry is checked once. Example: four entries
         ' with two expired leave two.
         For n = 1 To CacheItemList.Count
            Dim taken As CacheItem = Nothing
            If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
         Next

         ' Checked newest expiry first, so the latest matching load is reused.
         For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
            If cachedItem.IsMaxRows Then
               If ExactMatch(cachedItem.OfficeID, OfficeID) Then
                  cacheItemVersion = cachedItem
                  Exit For
               End If
            Else
               ' Both branches require an ID match, so a cached all-offices list is never reused
               ' for a single-office request; each distinct ID gets its own query and entry.
               If ExactMatch(cachedItem.OfficeID, OfficeID)
                  cacheItemVersion = cachedItem
                  Exit For
               End If
            End If
         Next

         ' Still Nothing only on a cache miss; a hit skips the database entirely.
         If cacheItemVersion.MasterData Is Nothing Then
            cacheItemVersion.CacheItemID = Date.Now.Ticks
            cacheItemVersion.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetOffice)
            cacheItemVersion.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetOffice)
            cacheItemVersion.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetOffice)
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
               ' Rows beyond MaxRows are dropped and IsMaxRows set. Example: MaxRows 200 and 250
               ' rows returned keeps 200 and flags the entry.
               If rowCount > cacheItemVersion.MaxRows Then
                  cacheItemVersion.IsMaxRows = True
                  dt = dt.AsEnumerable.Take(cacheItemVersion.MaxRows).CopyToDataTable
               End If

               cacheItemVersion.MasterData = dt

               ' Cached before Finalise; if Fill throws, this line is skipped and nothing is
               ' cached.
               CacheItemList.Add(cacheItemVersion)

               cacheItemVersion.Finalise(user, queryStart, Nothing, Nothing, Nothing, False)

            Catch ex2 As SqlException
               ' SQL errors and other errors are passed in separate Finalise arguments.
               cacheItemVersion.Finalise(user, queryStart, Nothing, Nothing, ex2, False)

            Catch ex1 As Exception
               cacheItemVersion.Finalise(user, queryStart, Nothing, ex1, Nothing, False)

            Finally
               ' Runs whether the query succeeded or failed, so the connection is closed on every
               ' path.
               conn?.CloseConn()
               conn.Dispose()
               da.Dispose()

            End Try

            ' Failed loads return here, skipping the max-rows handler.
            If Not cacheItemVersion.Success Then Return cacheItemVersion

         End If

         If cacheItemVersion.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItemVersion)

         ' The returned object is the one held in CacheItemList, so any change a caller makes to
         ' its MasterData also changes what later calls receive.
         Return cacheItemVersion

      Finally
         RENNONOR.HideDALHourGlass?.Invoke()

      End Try

   End Function
   ''' <summary>
   ''' OfficeID is sent and read back, so the saved office's ID comes back in ReturnValue.
   ''' </summary>
   Public Function Save(EmailSignature As String,
                        EngagementLetterAcceptanceText As String,
                        EngagementLetterAcceptanceURL As String,
                        EngagementLetterInformationText As String,
                        EngagementLetterInformationURL As String,
                        EngagementLetterTermsText As String,
                        EngagementLetterTermsURL As String,
                        OfficeID As Integer?,
                        PhoneNo As String,
                        CurrencyID As Integer?,
                        EmailRemoteServerID As Integer?,
                        EngagementLetterTermsInfoText As String,
                        EngagementLetterTermsEmailText as String
                        ) As ProcResult
      ' The list is kept on the ProcResult as Parameters, so the result records exactly what was
      ' sent.
      Dim sqlParameters As New List(Of SqlParameter)
      Dim user As String = Nothing

      RENNONOR.LastActivityDateTime = Date.Now

      Try
         sqlParameters.Add(CreateParameter("EmailSignature", SqlDbType.VarChar, ParameterDirection.Input, EmailSignature))
         sqlParameters.Add(CreateParameter("EngagementLetterAcceptanceText", SqlDbType.VarChar, ParameterDirection.Input, EngagementLetterAcceptanceText))
         sqlParameters.Add(CreateParameter("EngagementLetterAcceptanceURL", SqlDbType.VarChar, ParameterDirection.Input, EngagementLetterAcceptanceURL))
         sqlParameters.Add(CreateParameter("EngagementLetterInformationText", SqlDbType.VarChar, ParameterDirection.Input, EngagementLetterInformationText))
         sqlParameters.Add(CreateParameter("EngagementLetterInformationURL", SqlDbType.VarChar, ParameterDirection.Input, EngagementLetterInformationURL))
         sqlParameters.Add(CreateParameter("EngagementLetterTermsText", SqlDbType.VarChar, ParameterDirection.Input, EngagementLetterTermsText))
         sqlParameters.Add(CreateParameter("EngagementLetterTermsURL", SqlDbType.VarChar, ParameterDirection.Input, EngagementLetterTermsURL))
         ' The only InputOutput parameter; the procedure's value for it is read after execution.
         sqlParameters.Add(CreateParameter("OfficeID", SqlDbType.Int, ParameterDirection.InputOutput, OfficeID))
         sqlParameters.Add(CreateParameter("PhoneNo", SqlDbType.VarChar, ParameterDirection.Input, PhoneNo))
         sqlParameters.Add(CreateParameter("CurrencyID", SqlDbType.Int, ParameterDirection.Input, CurrencyID))
         sqlParameters.Add(CreateParameter("EmailRemoteServerID", SqlDbType.Int, ParameterDirection.Input, EmailRemoteServerID))
         sqlParameters.Add(CreateParameter("EngagementLetterTermsInfoText", SqlDbType.VarChar, ParameterDirection.Input, EngagementLetterTermsInfoText))
         sqlParameters.Add(CreateParameter("EngagementLetterTermsEmailText", SqlDbType.VarChar, ParameterDirection.Input, EngagementLetterTermsEmailText))

         Dim procResult As New ProcResult With {.ProcName = "usp_SaveOffice", .RootName = "Office", .Parameters = sqlParameters, .ProcType = Constants.Enums.ProcType.SAVE}

         RENNONOR.ShowDALHourGlass?.Invoke()
         Dim conn As New Connection
         Dim cmd As SqlCommand
         Dim queryStart As Long = Date.Now.Ticks

         Try

            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

            ' The timeout comes from the save procedure's own setting, not from any cached item.
            cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveOffice), .CommandText = procResult.ProcName}

            cmd.Parameters.AddRange(sqlParameters.ToArray)

            cmd.ExecuteNonQuery()

            ' The lookup by "@OfficeID" relies on the parameter created from "OfficeID" being
            ' reachable under that name. A null return is turned into an exception, so the save is
            ' finalised as failed rather than returning an empty ID.
            If cmd.Parameters("@OfficeID").Value Is DBNull.Value Then
               Throw New Exception("No value was returned for OfficeID")
            Else
               procResult.ReturnValue = CType(cmd.Parameters("@OfficeID").Value, Integer?)
            End If

            ' Outside the web context the save is also recorded through DBWebCacheExpiry.Save for
            ' the save procedure.
            If Not RENNONOR.IsWeb Then
               RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveOffice)
            End If

            procResult.Finalise(user, queryStart, Nothing, Nothing, Nothing, False)

         Catch ex2 As SqlException
            procResult.Finalise(user, queryStart, Nothing, Nothing, ex2, False)

         Catch ex1 As Exception
            procResult.Finalise(user, queryStart, Nothing, ex1, Nothing, False)

         Finally
            ' Runs in Finally, so related caches are expired even when the save failed or threw.
            CacheExpiry.ExpireSaveRelatedCache()
            conn?.CloseConn()
            conn.Dispose()

         End Try

         ' Errors are captured by Finalise rather than thrown, so callers must check the returned
         ' ProcResult.
         Return procResult

      Finally
         ' Hides the hourglass shown before the connection opened, on every path out of Save.
         RENNONOR.HideDALHourGlass?.Invoke()

      End Try

   End Function

End Class
End Namespace
