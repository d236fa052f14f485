' Serves a cached, filtered list of capital-gain property rows read from the stored procedure
' usp_GetTaxCapitalGainProperty_SimpleList. API.Get first resolves row security for the optional
' WebUID and drops expired CacheItem entries. It then looks for a cached item that can answer the
' request, and only when none fits does it run the procedure, cap the rows and store a new item.
' Either way, the chosen item's ApplyLinq builds a fresh CacheItem whose table holds only rows
' matching the requested IDs, flags and the user's permitted client IDs, with Fields supplying the
' column names.
Imports System.Data
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers
Namespace DAL.Silos.TaxCapitalGainProperty_SimpleList
    Public Class API
        ''' <summary>
        ''' Server, database and login used to open a connection whenever Get has to fetch from the
        ''' database.
        ''' </summary>
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

        ''' <summary>
        ''' Shared by every call on this API instance; BlockingCollection supplies the TryTake and
        ''' Add pair used to expire items.
        ''' </summary>
        Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "TaxCapitalGainProperty_SimpleList"

        ''' <summary>
        ''' True only when exactly one cached item carries this ID; IDs come from Date.Now.Ticks at
        ''' fetch time.
        ''' </summary>
        Default ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item As CacheItem In Me.CacheItemList
                        Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Sub New(appDbCredentials As Framework.AppDBCredentials)

            _appDbCredentials = appDbCredentials

        End Sub

        ''' <summary>
        ''' Boolean parameters defaulting to Nothing are just False, so a flag cannot be left unset;
        ''' False means no filter on that flag, both when matching cache entries and in ApplyLinq.
        ''' </summary>
        Function [Get](Optional ByVal TaxCapitalGainPropertyID As Integer? = Nothing, Optional ByVal TaxReturnID As Integer? = Nothing, Optional ByVal HasPropertyImprovement As Boolean = Nothing, Optional ByVal HasRented As Boolean = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

            'Create Item based on Parameters
            Dim item As New CacheItem(TaxCapitalGainPropertyID, TaxReturnID, HasPropertyImprovement, HasRented) With {.ProcName = "usp_GetTaxCapitalGainProperty_SimpleList", .RootName = "TaxCapitalGainProperty_SimpleList", .RootDisplayName = "TaxCapitalGainProperty_SimpleList"}
            ' Stays Nothing unless a WebUID is given and its lookup succeeds; it is passed to
            ' every Finalise call.
            Dim CompositeUserName As String = Nothing

            RENNONOR.LastActivityDateTime = Date.Now
            Try

                'Check WebUID is provided if RowSecurity needs to be considered
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    ' With row security on and no WebUID, the empty item is finalised and returned
                    ' without touching the cache or database.
                    item.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return item
                End If

                'Get CompositeUserName if RowSecurity needs to be considered
                Dim m As Framework.CacheItem
                If WebUID.HasValue Then
                    m = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not m.Success Then
                        item.Finalise(CompositeUserName, Nothing, m.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return item
                    Else
                        ' Reads the first row of the lookup result, so a successful lookup is
                        ' expected to return at least one row.
                        CompositeUserName = m.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    End If
                End If

                'Expire any aged items
                For n = 1 To CacheItemList.Count
                    ' The loop bound is read once, so each item present at the start is taken once
                    ' and put back only while its ExpiryDateTime is still in the future.
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                'Get Match
                For Each item_ As CacheItem In (From item__ As CacheItem In CacheItemList Order By item__.ExpiryDateTime Descending)

                    ' Items are tried latest-expiry first. A truncated item holds only the first
                    ' MaxRows rows, so it is reused only when all four filter values match
                    ' exactly; narrowing it further could miss rows that were cut off.
                    If item_.IsMaxRows Then
                        If Not GeneralHelpers.ExactMatch(item_.TaxCapitalGainPropertyID, TaxCapitalGainPropertyID) OrElse
                           Not GeneralHelpers.ExactMatch(item_.TaxReturnID, TaxReturnID) OrElse
                           Not GeneralHelpers.ExactMatch(item_.HasPropertyImprovement, HasPropertyImprovement) OrElse
                           Not GeneralHelpers.ExactMatch(item_.HasRented, HasRented) Then
                            Continue For
                        End If
                        item = item_
                        Exit For
                    Else

                        ' An untruncated item fits when each of its own filters is unset or equal
                        ' to the request, because ApplyLinq can narrow a wider result. Example: a
                        ' cached item with TaxReturnID Nothing answers a request for TaxReturnID
                        ' 7, and ApplyLinq keeps only rows whose TAXRETURNID is 7.
                        If item_.TaxCapitalGainPropertyID Is Nothing OrElse GeneralHelpers.ExactMatch(item_.TaxCapitalGainPropertyID, TaxCapitalGainPropertyID) Then
                            If item_.TaxReturnID Is Nothing OrElse GeneralHelpers.ExactMatch(item_.TaxReturnID, TaxReturnID) Then
                                ' A cached flag of False fits any requested flag; a cached True
                                ' fits only a request of True.
                                If Not item_.HasPropertyImprovement OrElse item_.HasPropertyImprovement = HasPropertyImprovement Then
                                    If Not item_.HasRented OrElse item_.HasRented = HasRented Then
                                        item = item_
                                        Exit For
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next

                'Fetch Data and add Cache Item
                If item.MasterData Is Nothing Then

                    'Set Cache ID
                    item.CacheItemID = Date.Now.Ticks

                    'Set Query Parameters
                    item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxCapitalGainProperty_SimpleList)
                    item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxCapitalGainProperty_SimpleList)
                    item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxCapitalGainProperty_SimpleList)

                    'Connection and Data Adapter
                    Dim cn As New Framework.Connection
                    Dim cmd As SqlCommand
                    Dim da As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim tic As Long = Date.Now.Ticks
                    item.Parameters = item.SQLParameters

                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()
                        If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(cn.ConnectionError)
                        End If

                        cmd = New SqlCommand With {.Connection = cn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = item.QueryTimeout, .CommandText = item.ProcName}
                        ' SQLParameters builds new SqlParameter objects on each read, so these are
                        ' distinct from the ones stored in item.Parameters; a SqlParameter can
                        ' belong to only one command's collection.
                        cmd.Parameters.AddRange(item.SQLParameters.ToArray)
                        da.SelectCommand = cmd
                        ' BeginLoadData and EndLoadData suspend notifications, index upkeep and
                        ' constraints while Fill loads the rows.
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        'Pick Top Rows
                        Dim rows As Integer = dt.Rows.Count

                        ' Example: with MaxRows 500 and 620 rows returned, the first 500 are kept
                        ' and IsMaxRows is set, which later limits reuse to exact matches.
                        If rows > item.MaxRows Then
                            item.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(item.MaxRows).CopyToDataTable
                        End If

                        'Add to Masterdata
                        item.MasterData = dt
                        ' Only a fetch that reaches this point is cached; a failed fetch is
                        ' finalised with its exception and never added.
                        CacheItemList.Add(item)
                        item.Finalise(CompositeUserName, tic, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlException
                        ' SQL Server errors and other exceptions go to separate Finalise
                        ' arguments.
                        item.Finalise(CompositeUserName, tic, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        item.Finalise(CompositeUserName, tic, Nothing, ex, Nothing, False)
                    Finally
                        ' The connection and adapter are released on success and failure alike.
                        If cn IsNot Nothing Then
                            cn.CloseConn()
                        End If
                        cn.Dispose()
                        da.Dispose()
                    End Try

                    ' A failed fetch is returned as is, without ApplyLinq.
                    If Not item.Success Then
                        Return item
                    End If

                End If

                'Handle MaxRows
                If item.IsMaxRows Then
                    ' Runs for both a freshly truncated fetch and a reused truncated cache item.
                    RENNONOR.HandleDALIsMaxRows?.Invoke(item)
                End If

                'Apply any Linq clauses
                Return item.ApplyLinq(TaxCapitalGainPropertyID, TaxReturnID, HasPropertyImprovement, HasRented, WebUID)
            Finally
                ' The outer Finally also covers the early returns, so the hide callback runs on
                ' every exit from Get.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class
    Public Class CacheExpiry
    End Class
    ''' <summary>
    ''' Holds one cached query result together with the filter values it was fetched with, which Get
    ''' compares against later requests.
    ''' </summary>
    Public Class CacheItem
        Inherits TELRAREL.Common.DAL.Framework.CacheItem

#Region " Properties "

        Property TaxCapitalGainPropertyID As Integer?
        Property TaxReturnID As Integer?
        Property HasPropertyImprovement As Boolean
        Property HasRented As Boolean

        ''' <summary>
        ''' Builds a new list of four input parameters on each read from the item's current property
        ''' values.
        ''' </summary>
        Readonly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim l As New List(Of SqlParameter)
                l.Add(Helpers.ParameterHelper.CreateParameter("TaxCapitalGainPropertyID", SqlDbType.Int, ParameterDirection.Input, TaxCapitalGainPropertyID))
                l.Add(Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
                l.Add(Helpers.ParameterHelper.CreateParameter("HasPropertyImprovement", SqlDbType.Bit, ParameterDirection.Input, HasPropertyImprovement))
                l.Add(Helpers.ParameterHelper.CreateParameter("HasRented", SqlDbType.Bit, ParameterDirection.Input, HasRented))
                Return l
            End Get
        End Property

        Readonly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim l As New List(Of SqlParameter)
                l.AddRange(SQLParameters)
                Return l
            End Get
        End Property

#End Region

#Region " Constructors "

        Sub New()

        End Sub

        Sub New(TaxCapitalGainPropertyID As Integer?, TaxReturnID As Integer?,
                 HasPropertyImprovement As Boolean,
                 HasRented As Boolean)

            Me.TaxCapitalGainPropertyID = TaxCapitalGainPropertyID
            Me.TaxReturnID = TaxReturnID
            Me.HasPropertyImprovement = HasPropertyImprovement
            Me.HasRented = HasRented

        End Sub

#End Region

        ''' <summary>
        ''' Returns a new item whose table is filtered to the requested values, leaving this cached
        ''' item and its MasterData untouched for later requests.
        ''' </summary>
        Function ApplyLinq(ByVal TaxCapitalGainPropertyID As Integer?, ByVal TaxReturnID As Integer?,
                           ByVal HasPropertyImprovement As Boolean, ByVal HasRented As Boolean,
                           WebUID As Integer?) As CacheItem

            ' The constructor values are overwritten at once with the requested filters, which are
            ' what the row filter below uses.
            Dim item As New CacheItem(Me.TaxCapitalGainPropertyID, Me.TaxReturnID, Me.HasPropertyImprovement, Me.HasRented)

            item.TaxCapitalGainPropertyID = TaxCapitalGainPropertyID
            item.TaxReturnID = TaxReturnID
            item.HasPropertyImprovement = HasPropertyImprovement
            item.HasRented = HasRented

            ' Cache metadata is copied over; MasterData is not, and is set below from this item's
            ' table.
            item.CacheItemID = CacheItemID
            item.CacheExpiryMins = CacheExpiryMins
            item.ExpiryDateTime = ExpiryDateTime
            item.ProcName = ProcName
            item.RootName = RootName
            item.RootDisplayName = RootDisplayName
            item.IsMaxRows = IsMaxRows

            'Rowsecurity
            Dim ClientIDs As New List(Of Integer?)
            ' Without a WebUID the list stays empty and the security test in the filter is
            ' skipped.
            If WebUID.HasValue Then
                ClientIDs = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, Silos.RowSecurity.Fields.CLIENTID) 'Set of valid ClientIDs
            End If

            'Filter and Add Rows to Linq DataTable if any Parameter (including WebUID) is called.
            If WebUID.HasValue OrElse (LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0) Then
                Dim rows As IEnumerable(Of DataRow)
                Try
                    ' ToList runs the query inside this Try.
                    ' Rows with a null CLIENTID pass the security test for every user. Each
                    ' flag filters only when it is requested as True.
                    rows = From row As DataRow In MasterData
                           Where (Not WebUID.HasValue OrElse row.Field(Of Integer?)(Fields.CLIENTID) Is Nothing OrElse ClientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID))) AndAlso
                           If(item.TaxCapitalGainPropertyID IsNot Nothing, row.Field(Of Integer?)(Fields.TAXCAPITALGAINPROPERTYID) = item.TaxCapitalGainPropertyID, True) AndAlso
                           If(item.TaxReturnID IsNot Nothing, row.Field(Of Integer?)(Fields.TAXRETURNID) = item.TaxReturnID, True) AndAlso
                           If(item.HasPropertyImprovement, row.Field(Of Boolean)(Fields.HASPROPERTYIMPROVEMENT) = item.HasPropertyImprovement, True) AndAlso
                           If(item.HasRented, row.Field(Of Boolean)(Fields.HASRENTED) = item.HasRented, True)
                           Select row
                    rows = rows.ToList()
                Catch ex As Exception
                    ' Wraps any error raised while reading row fields, such as a missing or
                    ' mistyped column.
                    Throw New Exception("Linq filtering exception for TaxCapitalGainProperty_SimpleList", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so when nothing matches, Clone
                ' yields an empty table with the same columns.
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    item.MasterData = rows.CopyToDataTable()
                Else
                    item.MasterData = MasterData.Clone
                End If
            Else
                ' Copy duplicates schema and rows, so the caller never holds the cached table
                ' itself.
                item.MasterData = MasterData.Copy
            End If

            'Return
            Return item

        End Function

    End Class
    ''' <summary>
    ''' Column names of the procedure's result set; ApplyLinq reads CLIENTID,
    ''' TAXCAPITALGAINPROPERTYID, TAXRETURNID, HASPROPERTYIMPROVEMENT and HASRENTED through them.
    ''' </summary>
    Public Module Fields

        Public CLIENTID As String = "CLIENTID"
        Public TAXCAPITALGAINPROPERTYFULLNAME As String = "TAXCAPITALGAINPROPERTYFULLNAME"
        Public TAXCAPITALGAINPROPERTYID As String = "TAXCAPITALGAINPROPERTYID"
        Public TAXRETURNID As String = "TAXRETURNID"
        ''' <summary>
        ''' Read as a non-nullable Boolean in ApplyLinq whenever its flag is requested as True, so a
        ''' null there surfaces as the wrapped Linq filtering exception.
        ''' </summary>
        Public HASPROPERTYIMPROVEMENT As String = "HASPROPERTYIMPROVEMENT"
        Public HASRENTED As String = "HASRENTED"
        Public PROPERTYSHORTADDRESS As String = "PROPERTYSHORTADDRESS"

    End Module
End Namespace
