' Timesheet list rows come from a stored procedure and are held in an in-memory cache of CacheItem
' objects, so a later request whose filters are covered by a cached entry skips the database. Get
' first drops expired entries, then looks for a reusable entry; only when none matches does it
' open a connection, fill a DataTable, cap it at the configured row limit and add the item to the
' cache. The caller's filters are then applied to the chosen item by ApplyLinq, and the
' hide-hourglass callback runs on every exit from Get.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.Timesheet_List
  Public Class CacheExpiry

  End Class

  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Shared by all Get calls on this instance; entries leave it only through the expiry pruning
    ''' at the start of Get.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Timesheet_List"
    ''' <summary>
    ''' True only when exactly one cached item has this ID, so duplicate IDs would report false.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return (From item In CacheItemList Where item.CacheItemID = id).Count() = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional LocationID As Integer? = Nothing, Optional TeamMemberUID As Integer? = Nothing, Optional CostCentreID As Integer? = Nothing, Optional ProjectID As Integer? = Nothing, Optional TimesheetTypeID As Integer? = Nothing, Optional TimesheetYear As Integer? = Nothing, Optional DateFrom As Date? = Nothing, Optional DateTo As Date? = Nothing, Optional OfficeID As Integer? = Nothing, Optional ClientID As Integer? = Nothing, Optional TimesheetSubTypeID As Integer? = Nothing) As CacheItem
      Dim _ret = New CacheItem(LocationID, TeamMemberUID, CostCentreID, ProjectID, TimesheetTypeID, TimesheetYear, DateFrom, DateTo, OfficeID, ClientID, TimesheetSubTypeID) With {
        .ProcName = "usp_GetTimesheet_List",
        .RootName = "Timesheet_List",
        .RootDisplayName = "Timesheet_List"
      }
      Dim _initError As String = Nothing
      RENNONOR.LastActivityDateTime = DateTime.Now
      Try
        ' The count is read once when the loop starts, so each item present at that moment is
        ' taken once and only unexpired items are put back; the re-added ones are not visited
        ' again.
        For n = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
        Next
        For Each item In (From ci In CacheItemList Order By ci.ExpiryDateTime Descending)
          ' A truncated item holds only part of its rows, so it is reused only when every filter,
          ' including the ones it left unset, matches exactly.
          If item.IsMaxRows Then
            If ExactMatch(item.LocationID, LocationID) AndAlso
              ExactMatch(item.TeamMemberUID, TeamMemberUID) AndAlso
              ExactMatch(item.CostCentreID, CostCentreID) AndAlso
              ExactMatch(item.ProjectID, ProjectID) AndAlso
              ExactMatch(item.TimesheetTypeID, TimesheetTypeID) AndAlso
              ExactMatch(item.TimesheetYear, TimesheetYear) AndAlso
              ExactMatch(item.DateFrom, DateFrom) AndAlso
              ExactMatch(item.DateTo, DateTo) AndAlso
              ExactMatch(item.OfficeID, OfficeID) AndAlso
              ExactMatch(item.ClientID, ClientID) AndAlso
              ExactMatch(item.TimesheetSubTypeID, TimesheetSubTypeID) Then
              _ret = item
              Exit For
            End If
          Else
            ' A complete item with an unset filter holds rows for every value of that filter and
            ' can serve any requested value, which ApplyLinq narrows later. For example, an item
            ' cached with LocationID Nothing serves a request for LocationID 5. Year and date
            ' range must always match exactly because ApplyLinq is not given them.
            If Not item.LocationID.HasValue OrElse ExactMatch(item.LocationID, LocationID) Then
              If Not item.TeamMemberUID.HasValue OrElse ExactMatch(item.TeamMemberUID, TeamMemberUID) Then
                If Not item.CostCentreID.HasValue OrElse ExactMatch(item.CostCentreID, CostCentreID) Then
                  If Not item.ProjectID.HasValue OrElse ExactMatch(item.ProjectID, ProjectID) Then
                    If Not item.TimesheetTypeID.HasValue OrElse ExactMatch(item.TimesheetTypeID, TimesheetTypeID) Then
                      If ExactMatch(item.TimesheetYear, TimesheetYear) AndAlso
                      ExactMatch(item.DateFrom, DateFrom) AndAlso
                      ExactMatch(item.DateTo, DateTo) Then
                        If Not item.OfficeID.HasValue OrElse ExactMatch(item.OfficeID, OfficeID) Then
                          If Not item.ClientID.HasValue OrElse ExactMatch(item.ClientID, ClientID) Then
                            If Not item.TimesheetSubTypeID.HasValue OrElse ExactMatch(item.TimesheetSubTypeID, TimesheetSubTypeID) Then
                              _ret = item
                              Exit For
                            End If
                          End If
                        End If
                      End If
                    End If
                  End If
                End If
              End If
            End If
          End If
        Next
        ' MasterData is still empty only when no cached item was chosen, so only then is the
        ' database queried.
        If _ret.MasterData Is Nothing Then
          _ret.CacheItemID = DateTime.Now.Ticks
          _ret.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTimesheet_List)
          _ret.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTimesheet_List)
          _ret.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTimesheet_List)
          Dim cn As New Connection
          Dim com As SqlCommand
          Dim dap As New SqlDataAdapter
          Dim dt As New DataTable
          Dim requestID As Long = DateTime.Now.Ticks
          _ret.Parameters = _ret.SQLParameters
          Try
            RENNONOR.ShowDALHourGlass?.Invoke()
            If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName,
                           _appDbCredentials.Password) Then
              Throw New Exception(cn.ConnectionError)
            End If
            com = New SqlCommand With {
            .Connection = cn.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = _ret.QueryTimeout,
            .CommandText = _ret.ProcName
          }
            com.Parameters.AddRange(_ret.SQLParameters.ToArray)
            dap.SelectCommand = com
            dt.BeginLoadData()
            dap.Fill(dt)
            dt.EndLoadData()
            ' With MaxRows 1000 and 1500 rows returned, only the first 1000 are kept and the item
            ' is flagged. If MaxRows is Nothing, the comparison yields Nothing and the whole table
            ' is kept.
            If dt.Rows.Count > _ret.MaxRows Then
              _ret.IsMaxRows = True
              dt = dt.AsEnumerable().Take(_ret.MaxRows.Value).CopyToDataTable
            End If
            _ret.MasterData = dt
            ' Only items whose fill completed are cached; a failure goes to a Catch before this
            ' line and leaves the cache unchanged.
            CacheItemList.Add(_ret)
            _ret.Finalise(_initError, requestID, Nothing, Nothing, Nothing, False)
          Catch sqlEx As SqlException
            _ret.Finalise(_initError, requestID, Nothing, Nothing, sqlEx, False)
          Catch ex As Exception
            _ret.Finalise(_initError, requestID, Nothing, ex, Nothing, False)
          Finally
            cn?.CloseConn()
            cn.Dispose()
            dap.Dispose()
          End Try
          ' A failed fetch returns the unfiltered item, whose state Finalise has set, and skips
          ' the max-rows callback and ApplyLinq.
          If Not _ret.Success Then
            Return _ret
          End If
        End If
        ' This also fires each time a cached truncated item is reused, not only on the fetch that
        ' truncated it.
        If _ret.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(_ret)
        Return _ret.ApplyLinq(LocationID, TeamMemberUID, CostCentreID, ProjectID, TimesheetTypeID, OfficeID, ClientID, TimesheetSubTypeID)
      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try
    End Function

  End Class
End Namespace
