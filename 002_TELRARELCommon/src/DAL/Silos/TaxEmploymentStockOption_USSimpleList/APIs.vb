Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Framework

Imports System.Data
Imports System.Linq
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent


Namespace DAL.Silos.TaxEmploymentStockOption_USSimpleList

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxEmploymentStockOption_USSimpleList"

        ''' <summary>
        ''' False both when no entry has the id and when two entries share it.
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
        ''' WebUID is not part of the cache key. One entry per TaxReturnID serves all users, and the
        ''' per-user client filter is applied to a copy on every successful return.
        ''' </summary>
        Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

            Dim ci As CacheItem = New CacheItem(TaxReturnID)

            ci.ProcName = "usp_GetTaxEmploymentStockOption_USSimpleList"
            ci.RootName = "TaxEmploymentStockOption_USSimpleList"
            ci.RootDisplayName = "TaxEmploymentStockOption_USSimpleList"

            Dim actUid As String = Nothing

            '// For the afk mechanism
            RENNONOR.LastActivityDateTime = Date.Now()

            Try

                ' With row security on, a call without WebUID ends here, before any cache lookup
                ' or database load.
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    ci.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return ci
                End If

                '// To help identify the Transaction and assist with Auditing. only rather than dig into that cache and risk DEALOCK
                '// for the purposes of this query we will get the Cache here and now

                If WebUID.HasValue Then
                    ' The user lookup runs before the cache scan, and its error message is passed
                    ' on. A successful lookup must return at least one row, else Rows(0) throws.
                    Dim dbUserCI As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not dbUserCI.Success Then
                        ci.Finalise(actUid, Nothing, dbUserCI.ExtendedErrorMessage)
                        Return ci

                    Else

                        actUid = dbUserCI.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)

                    End If
                End If

                '// Flush the cache of unused and past its Cache Expiry entries This is a Shared Object amongst API Calls. Ensures Thread Safe
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now() Then CacheItemList.Add(taken)
                Next

                '// Check the items and set to loop through the actual Master Data if a match is required
                For Each item As CacheItem In (From cached In CacheItemList Order By cached.ExpiryDateTime Descending)

                    ' Entries are scanned latest expiry first. Truncated and full entries alike
                    ' match only on an exact TaxReturnID, never on WebUID.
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
                    ci.QueryTimeout = RENNONOR.DataLayer().GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxEmploymentStockOption_USSimpleList)
                    ci.CacheExpiryMins = RENNONOR.DataLayer().GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxEmploymentStockOption_USSimpleList)   ' currently in Seconds
                    ci.MaxRows = RENNONOR.DataLayer().GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxEmploymentStockOption_USSimpleList)

                    Dim apsx As New Connection
                    Dim adp As New SqlDataAdapter
                    Dim dtb As New DataTable
                    Dim cmd As SqlCommand

                    Dim start As Long = Date.Now().Ticks

                    ci.Parameters = ci.SQLParameters

                    Try

                        ' The outer Finally hides this on every path, including early returns and
                        ' cache hits.
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        ' OpenConn reports failure by its return value. Throwing routes
                        ' ConnectionError to the general handler.
                        If Not apsx.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(apsx.ConnectionError)
                        End If

                        cmd = New SqlCommand With {
                               .Connection = apsx.Conn,
                               .CommandType = CommandType.StoredProcedure,
                               .CommandTimeout = ci.QueryTimeout,
                               .CommandText = ci.ProcName
                           }

                        ' A new SqlParameter object is built on each read. A parameter can belong
                        ' to only one command's collection.
                        cmd.Parameters.AddRange(ci.SQLParameters().ToArray)

                        adp.SelectCommand = cmd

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
                            ' Example: with MaxRows 500 and 730 rows returned, the first 500 are
                            ' kept and the entry is flagged. Exactly 500 rows is not flagged.
                            ci.IsMaxRows = True
                            ' With MaxRows 0 and any rows, CopyToDataTable gets an empty sequence
                            ' and throws into the general handler.
                            dtb = dtb.AsEnumerable.Take(ci.MaxRows).CopyToDataTable
                        End If


                        ' Data is attached before the entry is added, so no listed entry is seen
                        ' as a miss.
                        ci.MasterData = dtb

                        CacheItemList.Add(ci)

                        ci.Finalise(actUid, start)

                    Catch ex As SqlException
                        ci.Finalise(actUid, start, Nothing, Nothing, ex)

                    Catch ex As Exception
                        ci.Finalise(actUid, start, Nothing, ex)

                    Finally
                        If apsx IsNot Nothing Then apsx.CloseConn()
                        apsx.Dispose()
                        adp.Dispose()
                    End Try

                    ' A failed load returns here unfiltered, skipping both the max-rows handler
                    ' and ApplyLinq.
                    If Not ci.Success Then
                        Return ci
                    End If

                End If

                ' Fires for truncated entries, cache hits included, before the per-user filter
                ' runs.
                If ci.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(ci)
                End If

                '// Apply Linq to the results. Linq is done after so that the next caller can simply use partial params
                '// which holds the full result set rather than preempetively filtered

                Return ci.ApplyLinq(WebUID)

            Finally

                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function

    End Class

    Public Class CacheExpiry
    End Class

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

        ''' <summary>
        ''' Returns a new item holding a filtered or copied table, so the cached MasterData is never
        ''' changed here. Only id, expiry, names and IsMaxRows are carried over.
        ''' </summary>
        Public Function ApplyLinq(WebUID As Integer?) As CacheItem

            '// This function should be a REPLICATE of the Linq stored proc 
            '// Either here or as a Linq call to hit that by a discrete API call. However by hand will avoid a call to the DB 
            '// and more conservative on bandwidth

            '// Network Rules are the overriding rules unless overriden in the session object of the Data Layer. This is applied 


            '// The following variables will determine the constaints placed on the conditions to pull back
            '// This will be set differently depending upon whether Row Level Security is active
            '// This is reduced to an INTEGER list of results to attach to the Where Clause against a CLIENTID column to check membership
            Dim subscriptions As New List(Of Integer?)

            '/// We pass WebUID explicitly as we want to still EXPLICITLY enforce when RowSecurity.IsActive = false tl schedule can still call
            '/// This routine with a WebUID = Nothing and by pass the Security check


            If WebUID.HasValue Then
                ' These are the client ids the user may see. Without WebUID the list stays empty
                ' and is not used.
                subscriptions = RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data.DistinctValues(Of Integer?)(RowSecurity.Fields.CLIENTID)
            End If


            ' A separate item, so the shared cached entry keeps its full, unfiltered rows.
            Dim ci As CacheItem = New CacheItem(TaxReturnID)

            ci.CacheItemID = Me.CacheItemID
            ci.CacheExpiryMins = Me.CacheExpiryMins
            ci.ExpiryDateTime = Me.ExpiryDateTime
            ci.ProcName = Me.ProcName
            ci.RootName = Me.RootName
            ci.RootDisplayName = Me.RootDisplayName
            ci.IsMaxRows = Me.IsMaxRows

            '// This is the rightful place to apply the With statement in SQL and then embed this Linq logic within a main
            '// Query. 
            '// However prudence will not glass over the possibility of leaving all options open to providing alternate or 
            '// supplemenary processing later down the track and so will provide the With resultant here by code to the Child query that will then be Filtered 
            '// by its own conditions
            '// Plus note the important use of a STACKED list of joins to a single.
            '// I would normally by Default base ALL my Select statements SQL using CTE table  for each
            '// Entity and dependant on NON SARGABLE expressions in the WHERE clause
            '// Deferring TO the SQL Compiler to manange. In this way your code more self documents and can later be 
            '// converted to a SP variant with a mere copy and paste exercise into a CREATE PROCEDURE script
            '// An example stack

            'With Users As (
            '    Select WEBUID, USERNAME 
            '    From WebUser 
            '    Where RowStatus = 0
            '), AdminUsers AS (
            '    Select WEBUID, USERNAME
            '    From WebUser 
            '    Where RowStatus = 0 and UserType = 1
            ')

            'Select * from Users Inner Join [Policy] ON WebUser.WebUID = [Policy].WebUID
            'UNION 
            'Select * from AdminUsers Inner Join [Policy] ON WebUSer.WebUID = [Policy].WebUID


            '// other considerations are whether the Table supports ROLES and what role this user has
            '// We should also consider DATE functions and SQL 2016 HISTORY asks when dates appropriate inclusive of 
            '// getUTCdATE() type functions

            If WebUID.HasValue Then

                Dim items As IEnumerable(Of DataRow)

                Try

                    ' Rows with a null CLIENTID are kept for every user. Other rows are kept only
                    ' when their CLIENTID is in subscriptions. Example: subscriptions {4, 7} and
                    ' rows with CLIENTID 4, 9 and null keep the 4 and null rows.
                    items = From drw As DataRow In MasterData
                            Where (If(WebUID Is Nothing,
                              True,
                              If(drw.Field(Of Integer?)(Fields.CLIENTID) Is Nothing,
                                 True,
                                 subscriptions.Contains(drw.Field(Of Integer?)(Fields.CLIENTID)))))
                            Select drw

                    '// Sadly we dont have the option for an INCLUDES params presently in the 
                    '// Framework Collections. Only basic EQUALITY. THUS the code above REALLY should be Standard Collection code
                    '// but hey I gotta apply EXISTS parenthesis to show intent

                Catch ex As Exception
                    '// Most Prob syntax error will deceipher in legibility
                    Throw New Exception("Linq filtering exception for " & "TaxEmploymentStockOption_USSimpleList", ex)
                End Try

                '// Q: Why does this bit of code matter to me inside the main query
                '// DOES IT REALLY?
                '// It is FASTER as any fool knows. However do we NEED to care about someone else and how 
                '// the stats WILL look to their DBA
                '// We have questioned ourselves above and replied Yes, nevertheless.

                If items IsNot Nothing AndAlso items.Count > 0 Then
                    ' Count runs the filter once and CopyToDataTable runs it again.
                    ci.MasterData = items.CopyToDataTable
                Else
                    ' Clone copies the columns without any rows. CopyToDataTable throws on an
                    ' empty sequence, so an empty filter result takes this branch.
                    ci.MasterData = MasterData.Clone
                End If

            Else

                ' From Get this is reached only with row security off and no WebUID. Copy keeps
                ' callers from altering the cached table.
                ci.MasterData = MasterData.Copy

            End If

            Return ci

        End Function

    End Class

    Public Module Fields

        Public CLIENTID As String = "CLIENTID"
        Public TAXEMPLOYMENTSTOCKOPTIONFULLNAME As String = "TAXEMPLOYMENTSTOCKOPTIONFULLNAME"
        Public TAXEMPLOYMENTSTOCKOPTIONID As String = "TAXEMPLOYMENTSTOCKOPTIONID"
        Public TAXRETURNID As String = "TAXRETURNID"

    End Module

End Namespace
