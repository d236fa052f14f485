Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Framework

Imports System.Data
Imports System.Linq
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent


Namespace DAL.Silos.TaxEmploymentStockOption_USList

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxEmploymentStockOption_USList"

        ''' <summary>
        ''' This counts matches, so it is False both when no entry has the id and when two entries
        ''' share it. Ids are load-time ticks.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item In Me.CacheItemList
                        Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Returns the cached entry whose TaxReturnID matches exactly. Otherwise it runs the proc
        ''' and caches the result. TaxReturnID is the only cache key and the only proc parameter.
        ''' </summary>
        Public Function [Get](Optional TaxReturnID As Integer? = Nothing) As CacheItem

            ' When nothing matches, this fresh item stays in ci, and its MasterData of Nothing is
            ' what triggers the database load below.
            Dim ci As CacheItem = New CacheItem(TaxReturnID)

            ci.ProcName = "usp_GetTaxEmploymentStockOption_USList"
            ci.RootName = "TaxEmploymentStockOption_USList"
            ci.RootDisplayName = "TaxEmploymentStockOption_USList"

            Dim actUid As String = Nothing

            '// For the afk mechanism
            RENNONOR.LastActivityDateTime = Date.Now()

            Try

                '// Flush the cache of unused and past its Cache Expiry entries This is a Shared Object amongst API Calls. Ensures Thread Safe
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now() Then CacheItemList.Add(taken)
                Next

                '// Check the items and set to loop through the actual Master Data if a match is required
                For Each item As CacheItem In (From cached In CacheItemList Order By cached.ExpiryDateTime Descending)

                    ' Entries are scanned latest expiry first, so when two entries share a
                    ' TaxReturnID, the one expiring last wins. Truncated and full entries alike
                    ' match only on an exact TaxReturnID.
                    If item.IsMaxRows Then
                        '// If the Cache has fetched the MAX allowed for Rows then we can ONLY deem a match that is by an EXACT match
                        '// That said it would also have to be by EXACT match on whatever Parameters for the proc are passed to match on.
                        If Not GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                            Continue For
                        End If

                        '// MATCHED on Exact Match ... 

                        ci = item
                        Exit For
                    End If

                    '// PASS OR FAIL Exact Match
                    If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then

                        '// MATCHED on Exact Match ... 

                        ci = item
                        Exit For

                    End If

                Next

                If ci.MasterData Is Nothing Then


                    ' Load-time ticks become the id checked by CacheExists.
                    ci.CacheItemID = Date.Now().Ticks
                    ci.QueryTimeout = RENNONOR.DataLayer().GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxEmploymentStockOption_USList)
                    ci.CacheExpiryMins = RENNONOR.DataLayer().GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxEmploymentStockOption_USList)   ' currently in Seconds
                    ci.MaxRows = RENNONOR.DataLayer().GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxEmploymentStockOption_USList)

                    Dim apsx As New Connection
                    Dim adp As New SqlDataAdapter
                    Dim dtb As New DataTable
                    Dim cmd As SqlCommand

                    Dim start As Long = Date.Now().Ticks

                    ' Records the parameters this entry was loaded with.
                    ci.Parameters = ci.SQLParameters

                    Try

                        ' Shown only around a database load. The outer Finally hides it on every
                        ' path, including cache hits.
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        ' OpenConn reports failure by its return value. Throwing here routes it to
                        ' the general handler with ConnectionError as the message.
                        If Not apsx.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(apsx.ConnectionError)
                        End If

                        cmd = New SqlCommand With {
                               .Connection = apsx.Conn,
                               .CommandType = CommandType.StoredProcedure,
                               .CommandTimeout = ci.QueryTimeout,
                               .CommandText = ci.ProcName
                           }

                        ' SQLParameters builds new SqlParameter objects on each read, separate
                        ' from those kept in Parameters. A SqlParameter can belong to only one
                        ' command's collection.
                        cmd.Parameters.AddRange(ci.SQLParameters().ToArray)

                        adp.SelectCommand = cmd

                        ' Notifications, index upkeep and constraint checks are off during Fill.
                        ' EndLoadData turns them back on and checks constraints then.
                        dtb.BeginLoadData()

                        adp.Fill(dtb)

                        dtb.EndLoadData()

                        '// We'll assume the worst case that we WILL need to store Subsequent more relevant Results 
                        '// for MAX N amount of ROWS .
                        '// But if RowCount exceeds our MAX rows parameter simply then 
                        '// Remove rows until a MAX. 
                        '// Ignore if its all of them
                        '// YES this goes against the grain of System Expectations of discreet search parameters being applied to the SP and 
                        '// pulling just the related row, HOWEVER .....
                        '// I dont want multiple discreet Cache Entries in place when ONE Master Can suffice
                        '// Later on in the piece when we want to pull attributes of this cache again but passing different 
                        '// search paramaters, this OVERHEAD can then be avoided by checking that we do not already have them
                        '// and then we bounce to the DB for each Discreet combination of OPTIONAL search parameters
                        '// which can flood the DB. The OBJECTIVE is to get ALL the attributes of the cache if we need to and
                        '// not have to bounce to the DB more than once. Then effectively filter the data in the same way the DB would

                        If dtb.Rows.Count > ci.MaxRows Then
                            ' Example: with MaxRows 500 and 730 rows returned, the first 500 in
                            ' proc order are kept and the entry is flagged. Exactly 500 rows is
                            ' not flagged.
                            ci.IsMaxRows = True
                            ' With MaxRows 0 and any rows, Take yields nothing and CopyToDataTable
                            ' throws, which the general handler records.
                            dtb = dtb.AsEnumerable.Take(ci.MaxRows).CopyToDataTable
                        End If


                        ' Data is attached before the entry is added, so no listed entry is ever
                        ' seen as a miss with Nothing MasterData.
                        ci.MasterData = dtb

                        CacheItemList.Add(ci)

                        ci.Finalise(actUid, start)

                    Catch ex As SqlException
                        ' A SqlException goes into a separate Finalise argument from other
                        ' exceptions. If either is thrown before Add, the entry is never cached.
                        ci.Finalise(actUid, start, Nothing, Nothing, ex)

                    Catch ex As Exception
                        ci.Finalise(actUid, start, Nothing, ex)

                    Finally
                        ' Runs whether the load succeeded or failed.
                        If apsx IsNot Nothing Then apsx.CloseConn()
                        apsx.Dispose()
                        adp.Dispose()
                    End Try

                    ' A failed load returns here, so the max-rows handler never sees it.
                    If Not ci.Success Then
                        Return ci
                    End If

                End If

                ' Fires on every call that returns a truncated entry, cache hits included.
                If ci.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(ci)
                End If

                Return ci

            Finally

                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function

    End Class

    Public Class CacheExpiry
    End Class

    ''' <summary>
    ''' TaxReturnID is both the cache key and the only proc parameter.
    ''' </summary>
    Public Class CacheItem

        Inherits Framework.CacheItem

        Public Property TaxReturnID As Integer?

        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                                ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
                 }
            End Get
        End Property

        ''' <summary>
        ''' Currently holds exactly the SQL parameters.
        ''' </summary>
        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                Dim vList As New List(Of SqlParameter)
                vList.AddRange(SQLParameters())

                Return vList
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal TaxReturnID As Integer?)
            Me.New()

            Me.TaxReturnID = TaxReturnID

        End Sub

    End Class

    Public Module Fields

        Public CLIENTID As String = "CLIENTID"
        Public COMPOSITECOMPENSATIONTYPENAME As String = "COMPOSITECOMPENSATIONTYPENAME"
        Public COMPOSITEEMPLOYERNAME As String = "COMPOSITEEMPLOYERNAME"
        Public EXERCISEDATE As String = "EXERCISEDATE"
        Public EXERCISEPRICE As String = "EXERCISEPRICE"
        Public GRANTDATE As String = "GRANTDATE"
        Public GRANTPRICE As String = "GRANTPRICE"
        Public TAXEMPLOYMENTSTOCKOPTIONID As String = "TAXEMPLOYMENTSTOCKOPTIONID"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public CURRENCYCODE As String = "CURRENCYCODE"
        Public NOOFSHARES As String = "NOOFSHARES"
        Public VESTDATE As String = "VESTDATE"

    End Module

End Namespace
