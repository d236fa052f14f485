' Fetches the rows of usp_GetTaxReturn_NonUSSelfEmploymentVehicle for a TaxReturnID and keeps them
' in a per-API-instance cache. API.Get first checks the caller's security, drops expired cache
' items, and reuses an unexpired item whose TaxReturnID matches. Otherwise it runs the stored
' procedure, trims the rows to MaxRows and caches the result. Every successful call ends in
' CacheItem.ApplyLinq, which hands back a new item whose rows are filtered by the client IDs the
' WebUID may see, so the cached table itself is never returned.
Imports SqlClient = Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturn_NonUSSelfEmploymentVehicle
Public Class CacheExpiry
End Class
''' <summary>
''' One cached result for one TaxReturnID, carrying the procedure metadata and the MasterData table.
''' </summary>
Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    ''' <summary>
    ''' Serves as the cache key; Get compares it with GeneralHelpers.ExactMatch, so Nothing is a key
    ''' of its own.
    ''' </summary>
    Property TaxReturnID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Return New List(Of SqlClient.SqlParameter) From {
                DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
            }
        End Get
    End Property

    ''' <summary>
    ''' Builds a new list on each access, holding the same parameters as SQLParameters.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim result As New List(Of SqlClient.SqlParameter)
            result.AddRange(SQLParameters)
            Return result
        End Get
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(TaxReturnID As Integer?)
        MyBase.New()
        Me.TaxReturnID = TaxReturnID
    End Sub

    ''' <summary>
    ''' Returns a new item that copies this item's metadata but gets its own MasterData, so callers
    ''' cannot alter the cached table.
    ''' </summary>
    Public Shadows Function ApplyLinq(WebUID As Integer?) As TaxReturn_NonUSSelfEmploymentVehicle.CacheItem
        Dim result As New TaxReturn_NonUSSelfEmploymentVehicle.CacheItem(TaxReturnID) With {
            .CacheItemID = CacheItemID,
            .CacheExpiryMins = CacheExpiryMins,
            .ExpiryDateTime = ExpiryDateTime,
            .ProcName = ProcName,
            .RootName = RootName,
            .RootDisplayName = RootDisplayName,
            .IsMaxRows = IsMaxRows
        }

        ' Client IDs are looked up only when a WebUID is given; otherwise the list stays empty and
        ' is not used.
        Dim clientIDs As New List(Of Integer?)
        If WebUID.HasValue Then
            clientIDs = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
        End If

        'linq based row security
        If WebUID.HasValue Then
            Dim resultRows As IEnumerable(Of DataRow)
            Try
                ' Rows with a null CLIENTID are always kept, and other rows only if their ID is
                ' allowed: with allowed IDs {5, 7}, rows with 5, 9 and Nothing leave 5 and
                ' Nothing. Where is lazy, so the predicate actually runs when Count and
                ' CopyToDataTable enumerate it below.
                resultRows = MasterData.AsEnumerable _
                    .Where(Function(row)
                               If WebUID.HasValue Then
                                   If row.Field(Of Integer?)(Fields.CLIENTID).HasValue Then
                                       'return rows with clientid in clientids
                                       Return clientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID))
                                   End If
                               End If
                               'return all rows
                               Return True
                           End Function) _
                    .Select(Function(row) row)
            Catch ex As Exception
                Throw New Exception($"Linq filtering exception for TaxReturn_NonUSSelfEmploymentVehicle", ex)
            End Try

            If resultRows IsNot Nothing AndAlso resultRows.Count > 0 Then
                result.MasterData = resultRows.CopyToDataTable
            Else
                ' CopyToDataTable throws on an empty sequence, so Clone supplies the schema with
                ' no rows instead.
                result.MasterData = MasterData.Clone
            End If
        Else
            result.MasterData = MasterData.Copy
        End If
        Return result
    End Function

End Class
''' <summary>
''' Owns a cache that lives as long as this instance and is shared by every Get call on it.
''' </summary>
Public Class API

    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxReturn_NonUSSelfEmploymentVehicle"

    Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' True only when exactly one cached item has this ID.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
        End Get
    End Property

    Public Function [Get](Optional TaxReturnID As Integer? = Nothing,
                          Optional WebUID As Integer? = Nothing) As CacheItem

        Dim result As New CacheItem(TaxReturnID)
        result.ProcName = "usp_GetTaxReturn_NonUSSelfEmploymentVehicle"
        result.RootName = "TaxReturn_NonUSSelfEmploymentVehicle"
        result.RootDisplayName = "TDO"

        Dim userName As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now

        Try
            ' With row security on, a call without a WebUID gets a finalised item with no data and
            ' never reaches the database.
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return result
            End If

            If WebUID.HasValue Then
                Dim securityItem As DAL.Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not securityItem.Success Then
                    result.Finalise(userName, Nothing, securityItem.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return result
                Else
                    ' The user name is read from the first row of the security result and passed
                    ' to every Finalise call below.
                    userName = securityItem.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If
            End If

            ' Prunes expired items: the loop count is fixed at the start, so each item is taken
            ' once and only the unexpired ones are re-added.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            'Assign cache item to closest cache expiry date.
            For Each c In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                If c.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(c.TaxReturnID, TaxReturnID) Then
                        result = c
                        Exit For
                    End If
                Else
                    If GeneralHelpers.ExactMatch(c.TaxReturnID, TaxReturnID) Then
                        result = c
                        Exit For
                    End If
                End If
            Next

            ' MasterData is still Nothing only when no cached item matched.
            If result.MasterData Is Nothing Then
                result.CacheItemID = Now.Ticks
                result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_NonUSSelfEmploymentVehicle)
                result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_NonUSSelfEmploymentVehicle)
                result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_NonUSSelfEmploymentVehicle)

                Dim conn As New DAL.Framework.Connection
                Dim cmd As SqlClient.SqlCommand
                Dim adpt As New SqlClient.SqlDataAdapter
                Dim dt As New DataTable

                ' Start time of the fetch, handed to Finalise.
                Dim connectionDateTime As Long = Now.Ticks
                result.Parameters = result.SQLParameters

                Try
                    RENNONOR.ShowDALHourGlass?.Invoke

                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd = New SqlClient.SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = result.QueryTimeout,
                        .CommandText = result.ProcName
                    }
                    ' SQLParameters builds fresh SqlParameter objects, so these are not the ones
                    ' already stored in result.Parameters; a parameter can belong to only one
                    ' collection.
                    cmd.Parameters.AddRange(result.SQLParameters.ToArray)

                    adpt.SelectCommand = cmd
                    dt.BeginLoadData()
                    adpt.Fill(dt)
                    dt.EndLoadData()

                    ' If MaxRows is 500 and 620 rows come back, only the first 500 are kept and
                    ' IsMaxRows is set; a null MaxRows makes the comparison false, so no rows are
                    ' cut.
                    If dt.Rows.Count > result.MaxRows Then
                        result.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(result.MaxRows.Value).CopyToDataTable
                    End If

                    result.MasterData = dt

                    ' Only a fill that got this far is cached; the failures caught below are never
                    ' added.
                    CacheItemList.Add(result)
                    result.Finalise(userName, connectionDateTime, Nothing, Nothing, Nothing, False)
                Catch sqlex As SqlClient.SqlException
                    ' SQL errors and other errors go to different Finalise arguments.
                    result.Finalise(userName, connectionDateTime, Nothing, Nothing, sqlex, False)
                Catch ex As Exception
                    result.Finalise(userName, connectionDateTime, Nothing, ex, Nothing, False)
                Finally
                    conn?.CloseConn()
                    conn.Dispose()
                    adpt.Dispose()
                End Try

                ' A failed item is returned as it is, without row filtering.
                If Not result.Success Then Return result
            End If

            ' Runs for a truncated cache hit as well as for a new fetch.
            If result.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(result)

            Return result.ApplyLinq(WebUID)
        Finally
            ' Runs on every exit, including the early returns, although the hourglass is shown
            ' only on the database path.
            RENNONOR.HideDALHourGlass?.Invoke
        End Try
    End Function

End Class
End Namespace
