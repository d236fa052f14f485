' Serves PaymentBasisType rows from a stored procedure, filtered by two optional IDs, and caches
' each result set until it expires. When row security is on, a WebUID is required. The WebUID is
' resolved through DBUser_DALSecurity to a composite user name that is passed to Finalise. Get
' drops expired entries, then looks for a cached entry whose IDs fit the request. If none fits, it
' loads the data through the procedure and caches it. ApplyLinq then builds a new CacheItem
' holding only the rows for the requested PaymentBasisTypeID, so callers never receive the cached
' table itself.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.GeneralHelpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.PaymentBasisType

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Shared by every Get call on this instance, and the BlockingCollection makes TryTake and
        ''' Add safe across threads. Entries are added only after a fill completes.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "PaymentBasisType"

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Indexed as api(id), this is True only when exactly one cached entry has that ID.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Both IDs are optional, and Nothing means no filter on that column. WebUID is required
        ''' only when row security is on.
        ''' </summary>
        Public Function [Get](Optional PaymentBasisTypeID As Integer? = Nothing, Optional TaxAuthorityTypeID As Integer? = Nothing, Optional ByVal WebUID As Integer? = Nothing) As CacheItem

            ' Built with the requested IDs, so on a cache miss SQLParameters sends exactly these
            ' values to the procedure.
            Dim PaymentBasisType As New CacheItem(PaymentBasisTypeID, TaxAuthorityTypeID)
            PaymentBasisType.ProcName = "usp_GetPaymentBasisType"
            PaymentBasisType.RootName = "PaymentBasisType"
            PaymentBasisType.RootDisplayName = "PaymentBasisType"
            Dim CacheKey As String = Nothing

            Dim DBConn As Connection
            Dim Command As SqlCommand
            Dim Adapter As New SqlDataAdapter
            Dim Data As New DataTable

            RENNONOR.LastActivityDateTime = Date.Now

            Try

                ' Under row security, a call without a WebUID returns the unloaded item without
                ' touching the cache or the database.
                If RENNONOR.IsRowSecurity = True AndAlso WebUID Is Nothing Then
                    PaymentBasisType.Finalise(Nothing,, Nothing,, Nothing, True)
                    Return PaymentBasisType
                End If

                'If row security then get the security details for the webuid
                If WebUID IsNot Nothing Then
                    ' A WebUID is looked up whenever one is given, even with row security off. A
                    ' failed lookup is returned with that lookup's ExtendedErrorMessage.
                    Dim AllowList As TELRAREL.Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If AllowList.Success = False Then
                        PaymentBasisType.Finalise(CacheKey,, AllowList.ExtendedErrorMessage,, Nothing, False)
                        Return PaymentBasisType
                    End If
                    ' The first row's composite user name becomes the key passed to Finalise.
                    ' Cache matching below compares only the two IDs.
                    CacheKey = AllowList.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If

                'Load the data if its not in the cache or if its expired
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    ' VB evaluates the loop bound once and the queue returns entries in FIFO
                    ' order, so each entry is examined once and only unexpired ones are put back.
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                ' Entries are searched newest-expiry first, and the first match is reused.
                For Each item As CacheItem In (From ci As CacheItem In CacheItemList Order By ci.ExpiryDateTime Descending)
                    ' A truncated entry may lack rows, so it is reused only when both IDs match
                    ' the request.
                    If item.IsMaxRows = True Then
                        If ExactMatch(item.PaymentBasisTypeID, PaymentBasisTypeID) AndAlso ExactMatch(item.TaxAuthorityTypeID, TaxAuthorityTypeID) Then
                            PaymentBasisType = item
                            Exit For
                        End If
                    Else
                        ' A complete entry loaded with no PaymentBasisTypeID holds every type, so
                        ' it can serve any PaymentBasisTypeID for the same TaxAuthorityTypeID. For
                        ' example, an entry for (Nothing, 3) serves a request for (7, 3), and
                        ' ApplyLinq then keeps only type 7.
                        If item.PaymentBasisTypeID Is Nothing OrElse ExactMatch(item.PaymentBasisTypeID, PaymentBasisTypeID) Then
                            If ExactMatch(item.TaxAuthorityTypeID, TaxAuthorityTypeID) Then
                                PaymentBasisType = item
                                Exit For
                            End If
                        End If
                    End If
                Next

                If PaymentBasisType.MasterData Is Nothing Then

                    ' The ID is the creation time in 100-nanosecond ticks, which is the value the
                    ' CacheExists indexer looks up.
                    PaymentBasisType.CacheItemID = Date.Now.Ticks
                    PaymentBasisType.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetPaymentBasisType)
                    PaymentBasisType.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetPaymentBasisType)
                    PaymentBasisType.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetPaymentBasisType)

                    DBConn = New Connection
                    Data = New DataTable
                    Adapter = New SqlDataAdapter
                    Dim Start As Long = Date.Now.Ticks

                    'Get the parameter list
                    PaymentBasisType.Parameters = PaymentBasisType.SQLParameters

                    Try

                        RENNONOR.ShowDALHourGlass?.Invoke

                        'Open a connection to the database and set the command object
                        If Not DBConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            ' A failed open becomes an exception, so it reaches the general Catch
                            ' below and is passed to Finalise.
                            Throw New Exception(DBConn.ConnectionError)
                        End If

                        Command = New SqlCommand With {
                            .Connection = DBConn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = PaymentBasisType.QueryTimeout,
                            .CommandText = PaymentBasisType.ProcName
                            }
                        Command.Parameters.AddRange(PaymentBasisType.SQLParameters.ToArray)
                        Adapter.SelectCommand = Command

                        'Execute the procedure against the database
                        Data.BeginLoadData()
                        Adapter.Fill(Data)
                        Data.EndLoadData()

                        'Is the data table received too large
                        If Data.Rows.Count > PaymentBasisType.MaxRows Then
                            PaymentBasisType.IsMaxRows = True
                            ' For example, with MaxRows 500 and 620 rows returned, the first 500
                            ' rows are kept and IsMaxRows is set. Such an entry is then reused
                            ' only for the exact same IDs.
                            Data = (From row As DataRow In Data Take PaymentBasisType.MaxRows).CopyToDataTable
                        End If

                        'Add data to the cache item
                        PaymentBasisType.MasterData = Data

                        'Add the data to the cache
                        CacheItemList.Add(PaymentBasisType)

                        'Finalise the data object
                        PaymentBasisType.Finalise(CacheKey, Start)

                    Catch ex As SqlException
                        ' A SqlException goes in Finalise's fifth argument and any other exception
                        ' goes in its fourth. No Add has happened for this item, so a failed load
                        ' is not cached.
                        PaymentBasisType.Finalise(CacheKey, Start,,, ex)

                    Catch ex As Exception
                        PaymentBasisType.Finalise(CacheKey, Start,, ex)

                    Finally
                        If DBConn IsNot Nothing Then
                            DBConn.CloseConn()
                        End If
                        DBConn.Dispose()
                        Adapter.Dispose()
                    End Try

                    'If the data was received without exception then continue to linq
                    If PaymentBasisType.Success = False Then
                        ' A failed load is returned unfiltered, and the max-rows handler is not
                        ' called.
                        Return PaymentBasisType
                    End If

                End If

                ' This also runs on cache hits, so a truncated entry triggers the handler every
                ' time it is served.
                If PaymentBasisType.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(PaymentBasisType)

                'Apply the supplied parameters as a filter
                Return PaymentBasisType.ApplyLinq(PaymentBasisTypeID)

            Finally
                RENNONOR.HideDALHourGlass?.Invoke
            End Try

        End Function

    End Class

    Public Class CacheExpiry
    End Class

    Public Class CacheItem : Inherits TELRAREL.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Nothing means the entry was loaded for all payment basis types.
        ''' </summary>
        Public Property PaymentBasisTypeID As Integer?
        Public Property TaxAuthorityTypeID As Integer?

        Public Sub New()
        End Sub

        Public Sub New(PaymentBasisTypeID As Integer?, TaxAuthorityTypeID As Integer?)
            Me.PaymentBasisTypeID = PaymentBasisTypeID
            Me.TaxAuthorityTypeID = TaxAuthorityTypeID
        End Sub

        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                ' Both IDs are always sent, even when they are Nothing. CreateParameter decides
                ' how Nothing is passed.
                Return New List(Of SqlParameter) From {
                    CreateParameter("PaymentBasisTypeID", SqlDbType.Int, ParameterDirection.Input, PaymentBasisTypeID),
                    CreateParameter("TaxAuthorityTypeID", SqlDbType.Int, ParameterDirection.Input, TaxAuthorityTypeID)
                }
            End Get
        End Property

        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                Dim filters As New List(Of SqlParameter)
                filters.AddRange(SQLParameters)
                Return filters
            End Get
        End Property

        ''' <summary>
        ''' Returns a new item carrying this entry's cache metadata. Its PaymentBasisTypeID is set
        ''' to the requested value, so the result describes the request and not the cached entry it
        ''' came from.
        ''' </summary>
        Public Function ApplyLinq(PaymentBasisTypeID As Integer?) As CacheItem

            Dim PaymentBasisType As New CacheItem(Me.PaymentBasisTypeID, TaxAuthorityTypeID)
            With PaymentBasisType
                .PaymentBasisTypeID = PaymentBasisTypeID
                .CacheItemID = CacheItemID
                .CacheExpiryMins = CacheExpiryMins
                .ExpiryDateTime = ExpiryDateTime
                .ProcName = ProcName
                .RootName = RootName
                .RootDisplayName = RootDisplayName
                .IsMaxRows = IsMaxRows

                'Apply the linq filter if required, this is executed typically when there is a single column value that is changeable in a call
                'without, for example, getting a specific customer record.  Since the data will typically be cached, it is called by the linq query
                'instead of an additional database call

                If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

                    Dim projection As IEnumerable(Of System.Data.DataRow)
                    Try
                        ' A requested PaymentBasisTypeID of Nothing keeps every row. Otherwise
                        ' only rows whose PAYMENTBASISTYPEID equals it are kept, and rows with a
                        ' null value in that column compare as Nothing and are dropped.
                        projection = From row As System.Data.DataRow In MasterData Where .PaymentBasisTypeID Is Nothing OrElse row.Field(Of Integer?)(Fields.PAYMENTBASISTYPEID) = .PaymentBasisTypeID
                                     Select row
                    Catch ex As Exception
                        Throw New Exception("Linq filtering exception for PaymentBasisType", ex)
                    End Try

                    ' CopyToDataTable cannot build a table from an empty sequence. When nothing
                    ' matches, Clone gives an empty table with the same columns, so callers still
                    ' get a schema and never Nothing.
                    If projection IsNot Nothing AndAlso projection.Count > 0 Then
                        .MasterData = projection.CopyToDataTable
                    Else
                        .MasterData = MasterData.Clone
                    End If

                Else
                    ' Copy keeps the cached MasterData separate from the table handed to the
                    ' caller.
                    .MasterData = MasterData.Copy
                End If

            End With

            Return PaymentBasisType

        End Function

    End Class

    Public Module Fields

        ''' <summary>
        ''' Column names in the procedure's result set. PAYMENTBASISTYPEID is the column ApplyLinq
        ''' filters on.
        ''' </summary>
        Public PAYMENTBASISTYPEID As String = "PAYMENTBASISTYPEID"
        Public PAYMENTBASISTYPENAME As String = "PAYMENTBASISTYPENAME"
        Public TAXAUTHORITYTYPEID As String = "TAXAUTHORITYTYPEID"

    End Module

End Namespace
