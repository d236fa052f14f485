' Serves visa type rows from an in-memory cache and loads them through the usp_GetVisaType stored
' procedure only when no cached item can answer the request. Get applies row security through
' WebUID and purges expired items from CacheItemList. It then reuses the freshest item whose
' VisaTypeID covers the request, or else queries the database, trims to MaxRows and caches the
' result. The chosen item's ApplyLinq result for the requested VisaTypeID is returned.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Silos.VisaType.CacheItem

Namespace DAL.Silos.VisaType
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Shared by every Get call on this instance; BlockingCollection allows concurrent take and
    ''' add.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "VisaType"

    ''' <summary>
    ''' True only when exactly one cached item has the id; none or duplicates give False.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item In CacheItemList
                Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)

        _appDbCredentials = appDbCredentials

    End Sub

    Public Function [Get](Optional VisaTypeID? As Integer = Nothing, Optional WebUID? As Integer = Nothing) As CacheItem

        Dim result As New CacheItem(VisaTypeID)
        result.ProcName = "usp_GetVisaType"
        result.RootName = "VisaType"
        result.RootDisplayName = "VisaType"

        Dim securityUserName As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now
        Try
            ' With row security on and no WebUID, the call returns a finalised item with no data
            ' and no cache access.
            If RENNONOR.IsRowSecurity AndAlso (Not WebUID.HasValue) Then
                result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return result
            End If

            If WebUID.HasValue Then
                Dim securityReturn = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not securityReturn.Success Then
                    result.Finalise(securityUserName, Nothing, securityReturn.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return result
                End If
                ' Takes the user name from the first row, so a successful lookup must return at
                ' least one row.
                securityUserName = securityReturn.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If
            
            ' The count is read once; each item is taken once and re-added only if it has not yet
            ' expired.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            ' Items are checked newest expiry first, so the latest load wins among matches.
            For Each item In (From ci In CacheItemList
                                Order By ci.ExpiryDateTime Descending)
                ' A truncated item can serve only the exact VisaTypeID it was loaded for.
                If item.IsMaxRows Then
                    If (Not GeneralHelpers.ExactMatch(item.VisaTypeID, VisaTypeID)) Then
                        Continue For
                    End If
                Else
                    ' A complete item loaded without a VisaTypeID covers all visa types; one
                    ' loaded for a specific id serves only that id. For example, a cached Nothing
                    ' item serves a request for 3, but a cached 3 item cannot serve 4.
                    If item.VisaTypeID.HasValue AndAlso (Not GeneralHelpers.ExactMatch(item.VisaTypeID, VisaTypeID)) Then
                        Continue For
                    End If
                End If
                result = item
                Exit For
            Next

            ' MasterData is still Nothing only when no cached item matched.
            If result.MasterData Is Nothing Then

                ' The tick count becomes the id that CacheExists searches for.
                result.CacheItemID = Date.Now.Ticks
                result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetVisaType)
                result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetVisaType)
                result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetVisaType)
                Dim cn As New Connection()
                Dim cmd As SqlCommand
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable
                Dim enterDateTime = Date.Now.Ticks
                result.Parameters = result.SQLParameters ' Make sure that ID fields are in the Cache object.
                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    If Not cn.OpenConn(_appDbCredentials.Server,
                                        _appDbCredentials.Database,
                                        _appDbCredentials.UserName,
                                        _appDbCredentials.Password) Then
                        Throw New Exception(cn.ConnectionError)
                    End If
                    cmd = New SqlCommand
                    cmd.Connection = cn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = result.QueryTimeout
                    cmd.CommandText = result.ProcName
                    cmd.Parameters.AddRange(result.SQLParameters.ToArray)
                    da.SelectCommand = cmd
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    ' For example, with MaxRows 50 and 80 rows, only the first 50 are kept and the
                    ' item is flagged IsMaxRows.
                    If (dt.Rows.Count > result.MaxRows) Then
                        result.IsMaxRows = True
                        dt = (From row In dt).Take(result.MaxRows).CopyToDataTable
                    End If
                    result.MasterData = dt

                    ' Reached only after a successful fill, so a failed load is never cached.
                    CacheItemList.Add(result)
                    result.Finalise(securityUserName, enterDateTime, Nothing, Nothing, Nothing, False)
                Catch sqlException As SqlException
                    result.Finalise(securityUserName, enterDateTime, Nothing, Nothing, sqlException, False)
                Catch ex As Exception
                    result.Finalise(securityUserName, enterDateTime, Nothing, ex, Nothing, False)
                Finally
                    If cn IsNot Nothing Then cn.CloseConn()
                    cn.Dispose()
                    da.Dispose()

                End Try
                ' Failures are returned before any ApplyLinq filtering.
                If Not result.Success Then
                    Return result
                End If
            End If

            If result.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(result)
            End If
            Return result.ApplyLinq(VisaTypeID)
        Finally
            ' Hides the hour glass on every exit path, including early returns.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace
