Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxAuthority
  Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

#Region "Properties"
    Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxAuthority"
#End Region

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' This is True only when exactly one item has the id; two items with the same tick id give
    ''' False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    ''' <summary>
    ''' Nothing for a Boolean is False, so leaving out IsActive is the same as passing False.
    ''' </summary>
    Public Function [Get](Optional IsActive As Boolean = Nothing, Optional TaxAuthorityID As Integer? = Nothing) As CacheItem
      Dim oCache As New CacheItem(IsActive, TaxAuthorityID)
      oCache.ProcName = "usp_GetTaxAuthority"
      oCache.RootName = "TaxAuthority"
      oCache.RootDisplayName = "TaxAuthority"

      Dim oSQLConnStr As String = Nothing

      ' The activity time is updated before any work, so a failed call still counts as activity.
      RENNONOR.LastActivityDateTime = Date.Now
      Try
        'delete cache items that are past their expiry date
        For n = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
        Next

        'Get the most recent cache item to test (there can be multiples)
        For Each item As CacheItem In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)

          'Get the cache item that matches what you need
          If item.IsMaxRows Then
            ' A truncated item holds only the first MaxRows rows, so it is reused only for the
            ' exact same filter; any other filter could need rows that were cut off.
            If GeneralHelpers.ExactMatch(item.IsActive, IsActive) AndAlso GeneralHelpers.ExactMatch(item.TaxAuthorityID, TaxAuthorityID) Then
              oCache = item
              Exit For
            End If
          Else
            ' A complete item can serve a narrower request, because ApplyLinq filters locally: one
            ' loaded with IsActive False or with no TaxAuthorityID covers every value of that
            ' filter.
            If Not item.IsActive OrElse item.IsActive = IsActive Then
              If item.TaxAuthorityID Is Nothing OrElse GeneralHelpers.ExactMatch(item.TaxAuthorityID, TaxAuthorityID) Then
                oCache = item
                Exit For
              End If
            End If
          End If
        Next

        ' MasterData stays Nothing only when no cached item matched, so this branch is the cache
        ' miss.
        If oCache.MasterData Is Nothing Then
          Dim sqlAdaptor As SqlDataAdapter
          Dim sqlDataTable As DataTable
          Dim sqlCmd As SqlCommand
          ' The tick count becomes the key that CacheExists looks up.
          oCache.CacheItemID = Date.Now.Ticks
          ' Timeout, expiry and row limit are all read with the same setting key.
          oCache.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxAuthority)
          oCache.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxAuthority)
          oCache.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxAuthority)


          Using sqlDbConn As New Connection
            sqlAdaptor = New SqlDataAdapter
            sqlDataTable = New DataTable
            Dim id As Long = Date.Now.Ticks

            oCache.Parameters = oCache.SQLParameters

            Try
              'Call out to the ShowHourGlass delegate if it has been set.
              RENNONOR.ShowDALHourGlass?.Invoke()

              'Open the database connection
              If Not sqlDbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                Throw New Exception(sqlDbConn.ConnectionError)
              End If

              sqlCmd = New SqlCommand With {.Connection = sqlDbConn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = oCache.QueryTimeout, .CommandText = oCache.ProcName}

              'Add the SQL Parameters to the SQL Command
              sqlCmd.Parameters.AddRange(oCache.SQLParameters.ToArray)

              'Fill the Data Table
              sqlAdaptor.SelectCommand = sqlCmd

              ' BeginLoadData turns off notifications and constraint checks while the rows load,
              ' and EndLoadData turns them back on.
              sqlDataTable.BeginLoadData()
              sqlAdaptor.Fill(sqlDataTable)
              sqlDataTable.EndLoadData()

              'Attach the master data and add to cache
              If sqlDataTable.Rows.Count > oCache.MaxRows Then
                oCache.IsMaxRows = True
                sqlDataTable = sqlDataTable.AsEnumerable.Take(oCache.MaxRows).CopyToDataTable
              End If

              oCache.MasterData = sqlDataTable
              CacheItemList.Add(oCache)
              oCache.Finalise(oSQLConnStr, id, Nothing, Nothing, Nothing, False)
              'IMPORTANT The finalise function sets oCache.Success = True if there are no errors

            Catch sqlEx As SqlException
              oCache.Finalise(oSQLConnStr, id, Nothing, Nothing, sqlEx, False)
            Catch ex As Exception
              oCache.Finalise(oSQLConnStr, id, Nothing, ex, Nothing, False)
            Finally
              sqlDbConn.CloseConn()
              sqlDbConn.Dispose()
              sqlAdaptor.Dispose()
            End Try
          End Using

          'If the proc failed then return the cache item with error(s) to the BLL.
          If Not oCache.Success Then Return oCache
        End If

        ' This runs on a cache hit as well as on a fresh load, so the handler sees every truncated
        ' result.
        If oCache.IsMaxRows Then
          'Call out to the HandleMaxRows delegate if it has been set.
          RENNONOR.HandleDALIsMaxRows?.Invoke(oCache)
        End If

        'Apply Linq to the Cached Data and turn it into a proper object collection
        Return oCache.ApplyLinq(IsActive, TaxAuthorityID)

      Finally
        'Hide the HourGlass
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

    Public Function Save(
                         IsActive As Boolean,
                         TaxAuthorityID As Integer?,
                         TaxAuthorityName As String
                         ) As ProcResult

      Dim sqlParams As New List(Of SqlParameter)
      Dim oSQLConnStr As String = Nothing

      RENNONOR.LastActivityDateTime = Date.Now
      Try
        sqlParams.Add(Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
        ' This is InputOutput so that a Nothing ID is sent in and the procedure writes the saved
        ' ID back into the same parameter.
        sqlParams.Add(Helpers.ParameterHelper.CreateParameter("TaxAuthorityID", SqlDbType.Int, ParameterDirection.InputOutput, TaxAuthorityID))
        sqlParams.Add(Helpers.ParameterHelper.CreateParameter("TaxAuthorityName", SqlDbType.VarChar, ParameterDirection.Input, TaxAuthorityName))

        Dim oResult As New ProcResult
        oResult.ProcName = "usp_SaveTaxAuthority"
        oResult.RootName = "TaxAuthority"
        oResult.Parameters = sqlParams
        oResult.ProcType = ProcType.SAVE

        'Call out to the ShowHourGlass delegate if it has been set.
        RENNONOR.ShowDALHourGlass?.Invoke()
        Using sqlDbConn As New Connection
          Dim sqlCmd As SqlCommand
          Dim id As Long = Date.Now.Ticks

          Try
            'Open the database connection
            If Not sqlDbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(sqlDbConn.ConnectionError)
            End If

            sqlCmd = New SqlCommand With {.Connection = sqlDbConn.Conn, .CommandType = Data.CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxAuthority), .CommandText = oResult.ProcName}

            'Add the SQL Parameters to the SQL Command
            sqlCmd.Parameters.AddRange(sqlParams.ToArray)

            'Execute the command
            sqlCmd.ExecuteNonQuery()

            'check retVal for exceptions
            If sqlCmd.Parameters("@TaxAuthorityID").Value Is DBNull.Value Then
              Throw New Exception("No value was returned for TaxAuthorityID")
            Else
              oResult.ReturnValue = DirectCast(sqlCmd.Parameters("@TaxAuthorityID").Value, Integer?)
            End If

            oResult.Finalise(oSQLConnStr, id, Nothing, Nothing, Nothing, False)

          Catch sqlEx As SqlException
            oResult.Finalise(oSQLConnStr, id, Nothing, Nothing, sqlEx, False)
          Catch ex As Exception
            oResult.Finalise(oSQLConnStr, id, Nothing, ex, Nothing, False)
          Finally
            ' This is in Finally, so related caches expire even when the save fails.
            CacheExpiry.ExpireSaveRelatedCache()
            'Close and clean up the database connection
            sqlDbConn.CloseConn()
            sqlDbConn.Dispose()
          End Try
        End Using

        ' Errors come back inside the result from Finalise and are not thrown to the caller.
        Return oResult

      Finally
        'Hide the HourGlass
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

    Public Function Delete(
                           TaxAuthorityID As Integer?
                           ) As ProcResult

      Dim sqlParams As New List(Of SqlParameter)
      Dim oSQLConnStr As String = Nothing

      RENNONOR.LastActivityDateTime = Date.Now
      Try
        sqlParams.Add(Helpers.ParameterHelper.CreateParameter("TaxAuthorityID", SqlDbType.Int, ParameterDirection.Input, TaxAuthorityID))

        Dim oResult As New ProcResult
        oResult.ProcName = "usp_DeleteTaxAuthority"
        oResult.RootName = "TaxAuthority"
        oResult.Parameters = sqlParams
        oResult.ProcType = ProcType.DELETE

        'Call out to the ShowHourGlass delegate if it has been set.
        RENNONOR.ShowDALHourGlass?.Invoke()
        Using sqlDbConn As New Connection
          Dim sqlCmd As SqlCommand
          Dim id As Long = Date.Now.Ticks

          Try
            'Open the database connection
            If Not sqlDbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(sqlDbConn.ConnectionError)
            End If

            sqlCmd = New SqlCommand With {.Connection = sqlDbConn.Conn, .CommandType = Data.CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteTaxAuthority), .CommandText = oResult.ProcName}

            'Add the SQL Parameters to the SQL Command
            sqlCmd.Parameters.AddRange(sqlParams.ToArray)

            'Execute the command
            sqlCmd.ExecuteNonQuery()

            oResult.Finalise(oSQLConnStr, id, Nothing, Nothing, Nothing, False)

          Catch sqlEx As SqlException
            oResult.Finalise(oSQLConnStr, id, Nothing, Nothing, sqlEx, False)
          Catch ex As Exception
            oResult.Finalise(oSQLConnStr, id, Nothing, ex, Nothing, False)
          Finally
            ' This is in Finally, so related caches expire even when the delete fails.
            CacheExpiry.ExpireDeleteRelatedCache()
            'Close and clean up the database connection
            sqlDbConn.CloseConn()
            sqlDbConn.Dispose()
          End Try
        End Using

        ' Errors come back inside the result from Finalise and are not thrown to the caller.
        Return oResult

      Finally
        'Hide the HourGlass
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

End Namespace
