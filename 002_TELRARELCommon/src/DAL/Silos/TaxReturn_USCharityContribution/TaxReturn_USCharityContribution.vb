' Loads charity contribution rows for a tax return from a stored procedure, keeps each result as
' an expiring entry in an in-memory collection and gives callers a copy filtered by row security.
' When row security is on, API.Get first requires a WebUID, then resolves the user's composite
' name. Next it drops expired entries and reuses a cached entry whose TaxReturnID matches. Failing
' that, it runs the procedure, caps the rows at MaxRows and caches the table. Calls that get past
' the failure checks return CacheItem.ApplyLinq, which copies the entry and keeps only the rows
' whose CLIENTID the user may see.
Imports System.Data
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Framework


Namespace DAL.Silos.TaxReturn_USCharityContribution

    Public Class API

        ''' <summary>
        ''' Server, database and login used to open a new connection on each database read; set once
        ''' in the constructor.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Entries loaded by this API instance; Get prunes it by taking each item out and adding
        ''' back the ones still valid.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxReturn_USCharityContribution"

        ''' <param name="id">Cache Item Number?</param>
        ''' <remarks>False when the id does not exist</remarks>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get

                ' True only when exactly one stored entry has this CacheItemID; no match and
                ' duplicate matches both give False.
                Return (From item In CacheItemList
                        Where item.CacheItemID = id
                        ).Count = 1

            End Get

        End Property


        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Returns a filtered copy of cached or freshly loaded rows for TaxReturnID. Connection and
        ''' query errors are caught and passed to Finalise on the returned item, so callers should
        ''' check Success rather than expect an exception.
        ''' </summary>
        Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

            ' Starts as a blank entry. A matching cached entry replaces it below, and the database
            ' is read only if it still has no MasterData.
            Dim current As New CacheItem(TaxReturnID)
            current.ProcName = "usp_GetTaxReturn_USCharityContribution"
            current.RootName = "TaxReturn_USCharityContribution"
            current.RootDisplayName = "TDO"

            'Use the WebUserCompositeName to log against
            Dim RequestName As String = Nothing

            RENNONOR.LastActivityDateTime = Date.Now
            Try

                ' With row security on, a call that has no WebUID ends here before any data is
                ' loaded.
                If RENNONOR.IsRowSecurity Then
                    If WebUID Is Nothing Then
                        current.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                        Return current
                    End If
                End If


                'Row Security check. Must be authorised to reach this far

                If WebUID.HasValue Then
                    ' On failure, the user's ExtendedErrorMessage goes to Finalise and the empty
                    ' entry is returned.
                    Dim loadUser As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If loadUser.Success = False Then
                        current.Finalise(RequestName, Nothing, loadUser.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return current
                    End If

                    ' The composite user name from the first row is passed to every later Finalise
                    ' call.
                    RequestName = loadUser.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If


                'Remove overdue cached objects
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    ' The loop bound is fixed at the starting count, so each entry is taken once
                    ' and only those whose ExpiryDateTime is still ahead are added back. When
                    ' TryTake fails, AndAlso skips the add and that step does nothing.
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                'Does this Request Match the Cached Item requirements? Ordered by Expiry DateTime
                For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                    ' Entries that expire latest are tried first. A capped entry holds only part
                    ' of the rows, so it is reused only on an ExactMatch of TaxReturnID and
                    ' skipped otherwise; an uncapped entry goes through the same ExactMatch test
                    ' below.
                    If item.IsMaxRows Then
                        'Criteria must be exact when we are relying returning capped row count
                        If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) _
                        Then
                            current = item
                            Exit For
                        Else
                            Continue For
                        End If
                    End If

                    If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) _
                    Then
                        current = item
                        Exit For
                    End If
                Next

                ' No cached match: a new CacheItemID is taken from the current ticks, and this
                ' procedure's timeout, expiry minutes and row cap are read from the data layer.
                If current.MasterData Is Nothing Then

                    current.CacheItemID = Date.Now.Ticks

                    current.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_USCharityContribution)
                    current.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_USCharityContribution)
                    current.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_USCharityContribution)


                    'Hit the database for all records
                    Dim Connection As New Connection
                    Dim command As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim table1 As New DataTable()
                    Dim ScriptStartTicks As Long = Date.Now.Ticks

                    ' Parameters keeps one set of parameter objects for the entry, and the command
                    ' below gets a second, separate set from another SQLParameters read.
                    current.Parameters = current.SQLParameters

                    Try
                        ' Paired with HideDALHourGlass in the outer Finally, which runs on every
                        ' return path, including the early ones.
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        'Open Connection, Command and DataAdaptors
                        If Not Connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(Connection.ConnectionError)

                        ' Runs ProcName as a stored procedure under the timeout read above.
                        command = New SqlCommand With {
                            .Connection = Connection.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = current.QueryTimeout,
                            .CommandText = current.ProcName
                        }

                        command.Parameters.AddRange(current.SQLParameters.ToArray)

                        adapter.SelectCommand = command

                        'Read
                        table1.BeginLoadData()
                        ' BeginLoadData and EndLoadData around Fill suspend constraint checks and
                        ' index upkeep while rows arrive, then turn them back on.
                        adapter.Fill(table1)
                        table1.EndLoadData()

                        'Take Max rows if need be
                        Dim returnedRecordCount As Integer = table1.Rows.Count
                        ' Example: with MaxRows 500 and 730 rows returned, IsMaxRows is set and
                        ' the first 500 rows are kept in the procedure's order. With exactly 500
                        ' rows nothing is cut and the flag stays False.
                        If returnedRecordCount > current.MaxRows Then
                            current.IsMaxRows = True
                            table1 = table1.AsEnumerable.Take(CInt(current.MaxRows)).CopyToDataTable
                        End If

                        'Apply DataTable to CacheItem
                        current.MasterData = table1

                        'Add CachedItem to Collection of CachedItems
                        CacheItemList.Add(current)

                        'All Done. Returns DataTable of the TaxReturn_USCharityContribution object matched by TaxReturnID or all if null
                        current.Finalise(RequestName, ScriptStartTicks, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlException
                        ' SQL errors and other errors go to different Finalise arguments. Neither
                        ' path reaches CacheItemList.Add, so a failed read is not cached.
                        current.Finalise(RequestName, ScriptStartTicks, Nothing, Nothing, ex, False)

                    Catch ex As Exception
                        current.Finalise(RequestName, ScriptStartTicks, Nothing, ex, Nothing, False)
                    Finally
                        ' The connection is closed and disposed, along with the adapter, whether
                        ' the read succeeded or failed.
                        If Connection IsNot Nothing Then
                            Connection.CloseConn()
                        End If
                        Connection.Dispose()
                        adapter.Dispose()
                    End Try

                    ' An item whose Success is False is returned unfiltered and skips ApplyLinq.
                    If current.Success = False Then
                        Return current
                    End If

                End If

                ' Also runs for a capped entry reused from the cache, because IsMaxRows is stored
                ' on the entry.
                If current.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(current)

                'Apply Row Security and Filtering
                Return current.ApplyLinq(WebUID)

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function


    End Class


    Public Class CacheExpiry


    End Class


    ''' <summary>
    ''' Holds one TaxReturnID-keyed result. API.Get caches the instance itself and hands callers
    ''' only the copies that ApplyLinq makes.
    ''' </summary>
    Public Class CacheItem
        Inherits Framework.CacheItem

        Public Property TaxReturnID As Integer?

        ''' <summary>
        ''' A new list and new parameter objects are made on each read, which lets API.Get assign
        ''' one set to Parameters and give a different set to the SqlCommand.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
                    }
            End Get
        End Property

        ''' <summary>
        ''' A separate list holding the parameters from a single SQLParameters read, with nothing
        ''' added.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                'Same as Params + any lookups that are used to pickup Relationship ID
                Dim p1 As New List(Of SqlParameter)
                p1.AddRange(SQLParameters)

                Return p1
            End Get
        End Property

        ''' <summary> For Json Serialisation </summary>
        Public Sub New()

        End Sub

        Public Sub New(TaxReturnID As Integer?)

            MyBase.New()

            Me.TaxReturnID = TaxReturnID

        End Sub

        ''' <summary>
        ''' Copies the entry's metadata into a new item and gives it its own DataTable, so the
        ''' cached MasterData keeps every row whatever the user.
        ''' </summary>
        Public Function ApplyLinq(WebUID As Integer?) As CacheItem

            Dim item As New CacheItem(TaxReturnID)
            item.CacheItemID = Me.CacheItemID
            item.CacheExpiryMins = Me.CacheExpiryMins
            item.ExpiryDateTime = Me.ExpiryDateTime
            item.ProcName = Me.ProcName
            item.RootName = Me.RootName
            item.RootDisplayName = Me.RootDisplayName
            item.IsMaxRows = Me.IsMaxRows

            'People Filtering
            Dim accessibleClientList As New List(Of Integer?)
            ' Distinct CLIENTID values that the row security lookup returns for this user; without
            ' a WebUID the list stays empty.
            If WebUID.HasValue Then accessibleClientList = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)

            'Filtering
            If WebUID.HasValue Then

                Dim newmasterQuery As IEnumerable(Of DataRow)
                Try
                    ' Keeps rows whose CLIENTID is null or in the accessible list. Example: with
                    ' accessible {12} and rows whose CLIENTID is 12, 40 and null, the rows 12 and
                    ' null remain.
                    newmasterQuery = From row In Me.MasterData
                                     Where If(WebUID.HasValue,
                                              If(row.Field(Of Integer?)(Fields.CLIENTID).HasValue,
                                                 accessibleClientList.Contains(row.Field(Of Integer?)(Fields.CLIENTID)),
                                                 True),
                                              True)
                                     Select row
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TaxReturn_USCharityContribution", ex)
                End Try

                Dim newmasterTable As DataTable
                ' Because CopyToDataTable throws when there are no rows, an empty result becomes a
                ' Clone, with the same columns and no rows.
                If newmasterQuery IsNot Nothing _
                AndAlso newmasterQuery.Count > 0 Then newmasterTable = newmasterQuery.CopyToDataTable _
                Else newmasterTable = Me.MasterData.Clone

                item.MasterData = newmasterTable

            Else
                ' With no WebUID, the caller gets a full Copy of the rows, separate from the
                ' cached table.
                item.MasterData = Me.MasterData.Copy
            End If

            Return item

        End Function

    End Class


    ''' <summary>
    ''' Column names of the rows the stored procedure returns; ApplyLinq filters on CLIENTID.
    ''' </summary>
    Public Module Fields

        Public CLIENTID As String = "CLIENTID"
        Public HASTAXCHARITYCONTRIBUTION As String = "HASTAXCHARITYCONTRIBUTION"
        Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
        Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
        Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
        Public TAXYEAR As String = "TAXYEAR"
        Public WINSCREENID As String = "WINSCREENID"
        Public VERSIONNO As String = "VERSIONNO"

    End Module

End Namespace
