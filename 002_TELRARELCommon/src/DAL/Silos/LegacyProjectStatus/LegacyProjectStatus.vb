' Reads every LegacyProjectStatus row through the parameterless usp_GetLegacyProjectStatus
' procedure and caches the result in the API instance. Get purges expired entries and, having no
' key to match, returns whichever live entry expires last. Only when the cache is empty does it
' query the database, cap the rows at the configured limit and cache the table. CacheItem supplies
' an empty parameter list, and Fields holds two public string fields whose values equal their
' names.
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Silos.LegacyProject
Imports Microsoft.Data.SqlClient
Namespace DAL.Silos.LegacyProjectStatus
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' An item is added only after its table is filled, so any entry here already holds MasterData
    ''' and lets Get skip the query.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "LegacyProjectStatus"
    ''' <summary>
    ''' True only when exactly one cached entry carries this CacheItemID.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    ''' <summary>
    ''' Takes no arguments, so all calls share one cache and a hit returns the same cached object to
    ''' every caller.
    ''' </summary>
    Public Overloads Function [Get]() As CacheItem

        Dim Response As New CacheItem
        Response.ProcName = "usp_GetLegacyProjectStatus"
        Response.RootName = "LegacyProjectStatus"
        Response.RootDisplayName = "LegacyProjectStatus"

        Dim infoMessage As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now
        Try
            ' Each entry present at the start is taken once, and expired ones are not put back:
            ' two entries with one expired leave one.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            ' The loop exits on its first item, so it picks the entry with the latest
            ' ExpiryDateTime, or leaves the new Response in place when the cache is empty.
            For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                Response = item
                Exit For
            Next

            ' Reached only when the cache is empty after the purge.
            If Response.MasterData Is Nothing Then

                Response.CacheItemID = Date.Now.Ticks
                Response.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetLegacyProjectStatus)
                Response.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetLegacyProjectStatus)
                Response.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetLegacyProjectStatus)

                Dim conn As New Connection
                Dim cmd As SqlCommand
                Dim adp As New SqlDataAdapter
                Dim tbl As New DataTable
                Dim startDateTime As Long = Date.Now.Ticks
                'assign the parameters used for caching
                Response.Parameters = Response.SQLParameters

                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        cmd = New SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = Response.QueryTimeout,
                            .CommandText = Response.ProcName
                        }
                        ' Adds an empty array, because SQLParameters supplies no parameters for
                        ' this procedure.
                        cmd.Parameters.AddRange(Response.SQLParameters.ToArray)
                        adp.SelectCommand = cmd
                        tbl.BeginLoadData()
                        adp.Fill(tbl)
                        tbl.EndLoadData()

                        Dim recordCount = tbl.Rows.Count

                        ' With MaxRows 250 and 300 rows returned, the first 250 are kept and
                        ' IsMaxRows is set.
                        If recordCount > Response.MaxRows Then
                            Response.IsMaxRows = True
                            tbl = tbl.AsEnumerable.Take(Response.MaxRows).CopyToDataTable
                        End If

                        Response.MasterData = tbl

                        ' Cached before Finalise, so the cached object is the one Finalise
                        ' updates.
                        CacheItemList.Add(Response)
                        Response.Finalise(infoMessage, startDateTime)
                    Else
                        Throw New Exception(conn.ConnectionError)
                    End If
                Catch sex As SqlException
                    Response.Finalise(infoMessage, startDateTime, sqlEx:=sex)

                Catch ex As Exception
                    Response.Finalise(infoMessage, startDateTime, ex:=ex)

                Finally
                    conn?.CloseConn()
                    conn.Dispose()
                    adp.Dispose()
                End Try
                ' Failures return here; the failed Response is not cached and skips the max-rows
                ' handler.
                If Not Response.Success Then
                    Return Response
                End If
            End If
            ' Also runs for cache hits, so a capped table raises the handler each time it is
            ' served.
            If Response.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(Response)
            End If
            Return Response
        Finally
            ' Runs on every exit, including hits where the hourglass was never shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class

Public Class CacheExpiry


End Class

Public Class CacheItem
    Inherits DAL.Framework.CacheItem


    ''' <summary>
    ''' Always returns an empty list; it is still read for the cache's Parameters and for the
    ''' command.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter)


        End Get
    End Property

    ''' <summary>
    ''' A new list copying SQLParameters, so it is empty as well.
    ''' </summary>
    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
        Get
            Dim linqParams As New List(Of SqlParameter)
            linqParams.AddRange(SQLParameters)
            Return linqParams

        End Get
    End Property

End Class

Public Module Fields

    Public LEGACYPROJECTSTATUSID As String = "LEGACYPROJECTSTATUSID"
    Public PROJECTSTATUSNAME As String = "PROJECTSTATUSNAME"

End Module
End Namespace
