Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.SPCaller
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.TransferObjects
Imports TELRAREL.Common.TransferObjects.Framework
Imports TELRAREL.Common.TransferObjects.ExecutingContext

Namespace DAL.Silos.TaxProperty_CodeGen

    ''' <summary>
    ''' Loads usp_GetTaxProperty_CodeGen results per TaxReturnID into an in-memory list. Each call
    ''' is then served a filtered copy.
    ''' </summary>
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Friend Property CacheItemList As BlockingCollection(Of CacheItem)

        Friend Property CacheName As String

        ''' <summary>
        ''' True only when exactly one cached item has this ID. Two items sharing an ID give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)

            ' BlockingCollection lets concurrent calls add items to and take items from the cache.
            CacheItemList = New BlockingCollection(Of CacheItem)
            CacheName = "TaxProperty_CodeGen"
            _appDbCredentials = appDbCredentials

        End Sub

        ''' <summary>
        ''' Only TaxReturnID chooses the cache entry and the SQL call. The three flags only filter
        ''' the rows afterwards, so changing a flag never forces a reload.
        ''' </summary>
        Public Function [Get](Optional ByVal TaxReturnID As Integer? = Nothing,
                                   Optional ByVal IsNonUS As Boolean = False,
                                   Optional ByVal IsActive As Boolean = False,
                                   Optional ByVal IsNotActive As Boolean = False) As CacheItem

            ' This new item has no MasterData. If no cached item matches below, that is what sends
            ' the call to the database.
            Dim cache As New CacheItem(TaxReturnID)

            cache.ProcName = "usp_GetTaxProperty_CodeGen"

            cache.RootName = "TaxProperty_CodeGen"

            cache.RootDisplayName = "TaxProperty_CodeGen"

            Dim exm As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                ' clear redundant cache

                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next

                ' get latest matching set of params

                For Each item In CacheItemList.OrderByDescending(Function(cached) cached.ExpiryDateTime)

                    ' if a cache item is for max rows then see if the user params
                    '(eg address id, which don't make up max rows parameters) match,
                    ' but if it's not maxrows then match that as well.

                    If item.IsMaxRows Then

                        ' Both branches compare only TaxReturnID. The list is walked newest expiry
                        ' first, so the freshest matching load wins.
                        If Not GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then

                            Continue For

                        Else

                            cache = item

                            Exit For

                        End If

                    Else

                        If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then

                            cache = item

                            Exit For

                        End If

                    End If

                Next

                ' Still Nothing means no cached item matched, so the data is loaded now.
                If cache.MasterData Is Nothing Then

                    ' The ID comes from the clock, so two loads in the same tick would share an
                    ' ID, and CacheExists would then report False.
                    cache.CacheItemID = DateTime.Now.Ticks

                    ' The same key, 17025, selects the timeout, the expiry and the row limit.
                    ' These three must stay in step.
                    cache.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxProperty_CodeGen)

                    cache.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxProperty_CodeGen)

                    cache.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxProperty_CodeGen)

                    Dim con As New Framework.Connection
                    Dim cmd As SqlCommand = Nothing
                    Dim ada As New SqlDataAdapter
                    Dim dta As New DataTable
                    ' Start time in ticks, passed to Finalise on success and on failure alike.
                    Dim startTicks As Long = DateTime.Now.Ticks

                    cache.Parameters = cache.SQLParameters

                    Try

                        ' Hidden again in the outer Finally, even when the load fails and returns
                        ' early.
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        If Not con.OpenConn(_appDbCredentials.Server,
                                            _appDbCredentials.Database,
                                            _appDbCredentials.UserName,
                                            _appDbCredentials.Password) Then

                            ' This is caught by the general Catch below and recorded through
                            ' Finalise rather than propagated.
                            Throw New Exception(con.ConnectionError)

                        End If

                        cmd = New SqlCommand With {.Connection = con.Conn,
                                                   .CommandType = CommandType.StoredProcedure,
                                                   .CommandTimeout = cache.QueryTimeout,
                                                   .CommandText = cache.ProcName}

                        ' These are fresh parameter objects. A SqlParameter already held by
                        ' another collection, such as cache.Parameters, cannot be added to a
                        ' second one.
                        cmd.Parameters.AddRange(cache.SQLParameters.ToArray)

                        ada.SelectCommand = cmd

                        ' Suspends notifications, index upkeep and constraint checks while Fill
                        ' loads the rows.
                        dta.BeginLoadData()

                        ada.Fill(dta)

                        dta.EndLoadData()

                        ' A Nothing MaxRows makes this comparison Nothing, which If treats as
                        ' False, so the rows are not cut. For example, with MaxRows 500 and 750
                        ' rows returned, the first 500 are kept and IsMaxRows is set.
                        If dta.Rows.Count > cache.MaxRows Then

                            cache.IsMaxRows = True

                            dta = dta.AsEnumerable.Take(cache.MaxRows.Value).CopyToDataTable

                        End If

                        cache.MasterData = dta

                        ' The cache holds the unfiltered table. The flag filters are applied only
                        ' to the copy returned below.
                        CacheItemList.Add(cache)

                        cache.Finalise(exm, startTicks, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlException

                        cache.Finalise(exm, startTicks, Nothing, Nothing, ex, False)

                    Catch ex As Exception

                        cache.Finalise(exm, startTicks, Nothing, ex, Nothing, False)

                    Finally

                        If con IsNot Nothing Then

                            con.CloseConn()

                        End If

                        con.Dispose()

                        ada.Dispose()

                    End Try

                    ' A failed load returns this unfiltered item with its error state, skipping
                    ' the max-rows handler and the filtering.
                    If Not cache.Success Then

                        Return cache

                    End If

                End If

                ' Raised on every call that serves a truncated set, cache hits included, not only
                ' on the load that cut it.
                If cache.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cache)

                ' ApplyLinq returns a new item, so the cached entry and its rows stay unchanged
                ' for later callers.
                Return cache.ApplyLinq(IsNonUS, IsActive, IsNotActive)

            Finally

                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function

    End Class

    Public Class CacheExpiry

        Public Sub New()
        End Sub

    End Class

    ''' <summary>
    ''' Cache entry keyed by TaxReturnID. The filter flags are set only on the copies made by
    ''' ApplyLinq, so cached items keep them False.
    ''' </summary>
    Public Class CacheItem

        Inherits Framework.CacheItem

        Property TaxReturnID As Integer?

        ''' <summary>
        ''' Gets SQL parameters to be used for a call to the database. This is to be implemented
        ''' if it is required to put parts or all of the filtering into the SQL.
        ''' </summary>
        ''' <remarks>
        ''' When calling the database, these parameters will be used to retrieve the cache item for the respective parameters.
        ''' This is done in the "LinqParameters" property because for linq-filtered API calls, these parameters should match 
        ''' those executed in the SQL.
        ''' </remarks>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From
                    {
                        Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
                    }
            End Get
        End Property

        Public Property IsNonUS As Boolean

        Public Property IsActive As Boolean

        Public Property IsNotActive As Boolean

        ''' <summary>
        ''' Gets linq parameters for use in a linq-filtered API call (ie the cache will be created from the result set
        ''' of a SQL query, but the result set will be filtered by linq by the api the user uses).
        ''' </summary>
        ''' <remarks>
        ''' These match those used in the SQL because otherwise, while filtering with the linq parameters may be an improvement
        ''' on no filtering at all, linq-filtered cache has the same key as "standard" cache, and the result set could be a mish-mash
        ''' of the 2, ie SQL-parameterised-filtered from the filtering done by the SQL, plus items filtered with the linq, so only items
        ''' filtered by both the SQL AND linq would be returned.
        ''' </remarks>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get

                ' The flags come first and the SQL parameter last, so this list always holds four
                ' entries.
                Dim params As New List(Of SqlParameter) From
                    {
                        Helpers.ParameterHelper.CreateParameter("IsNonUS", SqlDbType.Bit, ParameterDirection.Input, IsNonUS),
                        Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive),
                        Helpers.ParameterHelper.CreateParameter("IsNotActive", SqlDbType.Bit, ParameterDirection.Input, IsNotActive)
                    }

                params.AddRange(SQLParameters)

                Return params

            End Get

        End Property

        Public Sub New()
        End Sub

        Public Sub New(TaxReturnID As Integer?)
            Me.TaxReturnID = TaxReturnID
        End Sub

        ''' <summary>
        ''' Filters TaxProperty_CodeGen using linq.
        ''' </summary>
        ''' <returns>The filtered cache item.</returns>
        Public Function ApplyLinq(IsNonUS As Boolean, IsActive As Boolean, IsNotActive As Boolean) As CacheItem

            Dim item As New CacheItem(TaxReturnID)

            item.IsNonUS = IsNonUS
            item.IsActive = IsActive
            item.IsNotActive = IsNotActive
            item.CacheItemID = CacheItemID
            item.CacheExpiryMins = CacheExpiryMins
            item.ExpiryDateTime = ExpiryDateTime
            item.ProcName = ProcName
            item.RootName = RootName
            item.RootDisplayName = RootDisplayName
            item.IsMaxRows = IsMaxRows

            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

                Dim data As IEnumerable(Of DataRow)

                Try

                    ' row.Field(Of Boolean) throws on DBNull, so a column must be non-null
                    ' whenever its flag is set. ToList evaluates the rows inside this
                    ' Try.
                    data = From row In MasterData
                           Where (Not IsNonUS OrElse (IsNonUS AndAlso row.Field(Of Boolean)(Fields.ISNONUS))) AndAlso
                                 (Not IsActive OrElse (IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE))) AndAlso
                                 (Not IsNotActive OrElse (IsNotActive AndAlso row.Field(Of Boolean)(Fields.ISNOTACTIVE)))
                           Select row
                    data = data.ToList()

                Catch ex As Exception

                    Throw New Exception("Linq filtering exception for TaxProperty_CodeGen", ex)

                End Try

                ' CopyToDataTable throws on an empty sequence. With no match, the result is a
                ' Clone, which has the schema but no rows.
                If data IsNot Nothing AndAlso data.Count > 0 Then

                    item.MasterData = data.CopyToDataTable

                Else

                    item.MasterData = MasterData.Clone

                End If

            Else

                item.MasterData = MasterData.Copy

            End If

            Return item

        End Function

    End Class

    ''' <summary>
    ''' Column names of the usp_GetTaxProperty_CodeGen result. ISNONUS, ISACTIVE and ISNOTACTIVE
    ''' must be Boolean columns for ApplyLinq.
    ''' </summary>
    Public Module Fields
        Public ADVERTISINGUSDEXPENSEAMT As String = "ADVERTISINGUSDEXPENSEAMT"
        Public AUTOMOBILEANDTRAVELUSDEXPENSEAMT As String = "AUTOMOBILEANDTRAVELUSDEXPENSEAMT"
        Public CCHEXCHANGERATE As String = "CCHEXCHANGERATE"
        Public CLEANINGANDMAINTENANCEUSDEXPENSEAMT As String = "CLEANINGANDMAINTENANCEUSDEXPENSEAMT"
        Public CONVERTTORENTDATEUSTEXT As String = "CONVERTTORENTDATEUSTEXT"
        Public COUNTY As String = "COUNTY"
        Public HASLANDVALUE As String = "HASLANDVALUE"
        Public HASOTHERINCOME As String = "HASOTHERINCOME"
        Public HASTAXPROPERTYEXPENSEOTHER As String = "HASTAXPROPERTYEXPENSEOTHER"
        Public INSURANCEUSDEXPENSEAMT As String = "INSURANCEUSDEXPENSEAMT"
        Public LEGALANDPROFESSIONALFEESUSDEXPENSEAMT As String = "LEGALANDPROFESSIONALFEESUSDEXPENSEAMT"
        Public MANAGEMENTFEESUSDEXPENSEAMT As String = "MANAGEMENTFEESUSDEXPENSEAMT"
        Public POSTCODE As String = "POSTCODE"
        Public SUPPLIESUSDEXPENSEAMT As String = "SUPPLIESUSDEXPENSEAMT"
        Public TAXESANDLICENSESUSDEXPENSEAMT As String = "TAXESANDLICENSESUSDEXPENSEAMT"
        Public TAXPROPERTYID As String = "TAXPROPERTYID"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public TOWN As String = "TOWN"
        Public USDBUILDINGVALUE As String = "USDBUILDINGVALUE"
        Public USDLANDVALUE As String = "USDLANDVALUE"
        Public USDOTHERINCOMEAMT As String = "USDOTHERINCOMEAMT"
        Public USDRENTAMT As String = "USDRENTAMT"
        Public UTILITIESUSDEXPENSEAMT As String = "UTILITIESUSDEXPENSEAMT"
        Public ENTITYID As String = "ENTITYID"
        Public CCHTAXCOUNTRYCODE As String = "CCHTAXCOUNTRYCODE"
        Public ISUS As String = "ISUS"
        Public STREETADDRESS As String = "STREETADDRESS"
        Public USSTATECODE As String = "USSTATECODE"
        Public LIFERATE As String = "LIFERATE"
        Public RENTDAYS As String = "RENTDAYS"
        Public OWNERSHIPPERCENT As String = "OWNERSHIPPERCENT"
        Public CURRENCYCODE As String = "CURRENCYCODE"
        Public ENTITYID_8858 As String = "ENTITYID_8858"
        Public ISNONUS As String = "ISNONUS"
        Public FUNCTIONALCURRENCYINCOMEAMT As String = "FUNCTIONALCURRENCYINCOMEAMT"
        Public FUNCTIONALCURRENCYNETINCOMEAMT As String = "FUNCTIONALCURRENCYNETINCOMEAMT"
        Public TOTALFUNCTIONALCURRENCYEXPENSEAMT As String = "TOTALFUNCTIONALCURRENCYEXPENSEAMT"
        Public USDPURCHASEPRICE As String = "USDPURCHASEPRICE"
        Public CCHCURRENCYTEXT As String = "CCHCURRENCYTEXT"
        Public NONUSMORTGAGEINTERESTUSDEXPENSEAMT As String = "NONUSMORTGAGEINTERESTUSDEXPENSEAMT"
        Public OTHERINTERESTUSDEXPENSEAMT As String = "OTHERINTERESTUSDEXPENSEAMT"
        Public USMORTGAGEINTERESTUSDEXPENSEAMT As String = "USMORTGAGEINTERESTUSDEXPENSEAMT"
        Public ISACTIVE As String = "ISACTIVE"
        Public ISNOTACTIVE As String = "ISNOTACTIVE"
        Public HASPROFORMADATA As String = "HASPROFORMADATA"
        Public HASPROPERTYIMPROVEMENTORNOPROFORMADATA As String = "HASPROPERTYIMPROVEMENTORNOPROFORMADATA"
        Public CCHTSJTYPENAME As String = "CCHTSJTYPENAME"
        Public COMMISSIONSUSDEXPENSEAMT As String = "COMMISSIONSUSDEXPENSEAMT"
        Public REPAIRSUSDEXPENSEAMT As String = "REPAIRSUSDEXPENSEAMT"
        Public EXCHANGERATE As String = "EXCHANGERATE"
    End Module

End Namespace
