' Fetches TaxPayment_IRSSimpleList stored-procedure results per TaxReturnID and keeps loaded
' tables in an in-memory cache shared by every call on an API instance. Get first purges expired
' entries, then reuses a cached item whose TaxReturnID matches exactly. Only on a miss does it run
' the procedure, trim the table to MaxRows and add the item to CacheItemList. Successful results
' are returned through ApplyLinq as a new CacheItem, client-filtered when a WebUID is given.
' Row-security refusals, user lookup failures and load failures return the item directly without
' caching it.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL
Namespace DAL.Silos.TaxPayment_IRSSimpleList
Public Class API

    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    ''' <summary>
    ''' Entries are added only after a successful load and leave only through the expiry purge in
    ''' Get.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxPayment_IRSSimpleList"

    Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
        Get
            ' True only when exactly one entry has this ID, so duplicate IDs report False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional TaxReturnID As Int32? = Nothing, Optional WebUID As Int32? = Nothing) As CacheItem

        Dim cacheItem = New CacheItem(TaxReturnID)
        cacheItem.ProcName = "usp_GetTaxPayment_IRSSimpleList"
        cacheItem.RootName = "TaxPayment_IRSSimpleList"
        cacheItem.RootDisplayName = "TaxPayment_IRSSimpleList"

        Dim emailAddress As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now

        Try

            ' With row security on, a call that gives no WebUID gets no data, only an item
            ' finalised with its last flag set.
            If RENNONOR.IsRowSecurity = True _
            AndAlso (WebUID Is Nothing) Then
                cacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return cacheItem
            End If

            If (WebUID IsNot Nothing) _
            Then
                ' The user's composite name is passed to Finalise on every later outcome,
                ' including load failures.
                Dim dbUser = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If dbUser.Success = False Then
                    cacheItem.Finalise(emailAddress, Nothing, dbUser.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return cacheItem
                Else
                    emailAddress = dbUser.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If
            End If

            ' Count is read once, so each current entry is taken once and re-added only if
            ' unexpired: with 3 entries and 1 expired, 2 remain.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            ' Newest expiry first, so when several entries share a TaxReturnID the most recently
            ' loaded one is reused.
            For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                If item.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) = False Then
                        Continue For
                    Else
                        cacheItem = item
                        Exit For
                    End If
                Else
                    If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                        cacheItem = item
                        Exit For
                    End If
                End If
            Next

            ' The item created at the top of Get has no MasterData, so reaching here with none
            ' means no cached match was found.
            If cacheItem.MasterData Is Nothing Then

                'Cache the new request
                cacheItem.CacheItemID = Date.Now.Ticks

                'Get the TimeOut value to apply
                cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(TELRAREL.Common.DAL.ProcID.usp_GetTaxPayment_IRSSimpleList)

                'Get the CacheExpiryMins value to apply
                cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(TELRAREL.Common.DAL.ProcID.usp_GetTaxPayment_IRSSimpleList)

                'Get the MaxRows value to apply
                cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(TELRAREL.Common.DAL.ProcID.usp_GetTaxPayment_IRSSimpleList)

                Dim dalConn = New Framework.Connection
                Dim myCommand As Microsoft.Data.SqlClient.SqlCommand
                Dim SDA As New Microsoft.Data.SqlClient.SqlDataAdapter
                Dim DT As New DataTable
                Dim startTime As Long = Date.Now.Ticks

                cacheItem.Parameters = cacheItem.SQLParameters

                Try

                    RENNONOR.ShowDALHourGlass?.Invoke()

                    ' A failed open becomes an exception carrying the connection error, recorded
                    ' through Finalise by the general Catch.
                    If dalConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(dalConn.ConnectionError)

                    myCommand = New Microsoft.Data.SqlClient.SqlCommand With {.Connection = dalConn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheItem.QueryTimeout, .CommandText = cacheItem.ProcName}

                    myCommand.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
                    SDA.SelectCommand = myCommand
                    DT.BeginLoadData()
                    SDA.Fill(DT)
                    DT.EndLoadData()

                    'Trim MaxRows
                    If DT.Rows.Count > cacheItem.MaxRows Then
                        ' With MaxRows 500 and 620 rows returned, the item is flagged and only the
                        ' first 500 rows are kept and cached.
                        cacheItem.IsMaxRows = True
                        DT = DT.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable
                    End If

                    cacheItem.MasterData = DT

                    'Successfully completed data load
                    CacheItemList.Add(cacheItem)
                    ' The item joins the cache before Finalise runs.
                    cacheItem.Finalise(emailAddress, startTime, Nothing, Nothing, Nothing, False)

                Catch sqlexc As SqlException
                    cacheItem.Finalise(emailAddress, startTime, Nothing, Nothing, sqlexc, False)
                Catch exc As Exception
                    cacheItem.Finalise(emailAddress, startTime, Nothing, exc, Nothing, False)
                Finally

                    If (dalConn IsNot Nothing) Then
                        dalConn.CloseConn()
                    End If

                    dalConn.Dispose()
                    SDA.Dispose()

                End Try

                ' Failed loads skip ApplyLinq and the max-rows handler and are never cached.
                If cacheItem.Success = False Then Return cacheItem

            End If

            ' Runs for both cached and freshly loaded truncated results.
            If cacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)

            Return cacheItem.ApplyLinq(WebUID)

        Finally
            ' Runs on every exit from the outer Try, including the early returns that happen
            ' before the hourglass is shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace
