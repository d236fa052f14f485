' Loads the result of usp_GetTaxSelfEmployment_CodeGen for one TaxReturnID, keeps the loaded table
' in an in-memory cache, and returns filtered copies of it. API.Get first drops expired entries
' from CacheItemList. It then reuses a cached item with a matching TaxReturnID, or runs the stored
' procedure, trims the rows to MaxRows and adds the new item to the list. Last,
' CacheItem.ApplyLinq applies the four Boolean flags to a copy of the rows, so the cached table
' stays whole for later calls. CacheItemList is the state that every Get call on one API instance
' shares. Fields names the columns that the filter reads.
Option Explicit On
Option Strict On

Imports TELRAREL.Common.DAL.Framework
Imports Microsoft.Data.SqlClient
Imports SqlClient = Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxSelfEmployment_CodeGen
Public Class API
	''' <summary>
	''' Supplies the server, database and login for every connection that Get opens on a cache miss.
	''' </summary>
	Private ReadOnly _appDbCredentials As AppDBCredentials

	''' <summary>
	''' Shared by every Get call on this instance. It holds unfiltered tables, one per loaded
	''' TaxReturnID.
	''' </summary>
	Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

	Friend Property CacheName As String = "TaxSelfEmployment_CodeGen"

	''' <summary>
	''' True only when exactly one cached item has this id. Both no match and duplicate ids give
	''' False.
	''' </summary>
	Default ReadOnly Property CacheExists(ByVal id As Long) As Boolean
		Get
			Dim r = From item In CacheItemList
					Where item.CacheItemID = id
					Select item
			Return r.Count = 1
		End Get
	End Property

	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	Public Function [Get](
 Optional ByVal IsNotSelfEmploymentUS As Boolean = False,
 Optional ByVal TaxReturnID As Integer? = Nothing,
 Optional ByVal IsActive As Boolean = False,
 Optional ByVal IsNotActive As Boolean = False,
 Optional ByVal HasProformaData As Boolean = False) As CacheItem

		' Acts as the cache-miss marker. Its MasterData stays Nothing unless a cached item
		' replaces it in the search below, and that Nothing triggers the database load.
		Dim CacheItem As New CacheItem(TaxReturnID) With {
				.ProcName = "usp_GetTaxSelfEmployment_CodeGen",
				.RootName = "TaxSelfEmployment_CodeGen",
				.RootDisplayName = "TaxSelfEmployment_CodeGen"
			}

		Dim Message As String = Nothing

		' Stamped on every call, whether it is a cache hit or a miss.
		TELRAREL.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

		Try
			'expire stale cache items
			For n = 1 To CacheItemList.Count
				' The loop bound is fixed at the starting count, so each item is taken once and
				' put back only if it has not expired. For example, with items expiring at 10:05
				' and 10:20 and the time now 10:10, only the 10:20 item is put back.
				Dim taken As CacheItem = Nothing
				If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
			Next

			'NOTE: we get the newest first to favour newly loaded data (just in case)
			For Each ci In (From item In CacheItemList Order By item.ExpiryDateTime Descending)
				' Both branches keep the first item, in newest-expiry order, whose TaxReturnID
				' ExactMatch accepts. For example, two items for TaxReturnID 42 expiring at 10:05
				' and 10:20 resolve to the 10:20 one.
				If ci.IsMaxRows Then
					If Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(ci.TaxReturnID, TaxReturnID) Then Continue For
					CacheItem = ci
					Exit For
				Else
					If TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(ci.TaxReturnID, TaxReturnID) Then
						CacheItem = ci
						Exit For
					End If
				End If
			Next

			' A miss: the item is filled from the database using the timeout, expiry and row limit
			' configured for this procedure.
			If CacheItem.MasterData Is Nothing Then
				' Current ticks give each loaded item a distinct id, which CacheExists looks up.
				CacheItem.CacheItemID = Date.Now.Ticks
				CacheItem.QueryTimeout = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxSelfEmployment_CodeGen)
				CacheItem.CacheExpiryMins = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxSelfEmployment_CodeGen)
				CacheItem.MaxRows = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxSelfEmployment_CodeGen)

				Dim myDB As New DAL.Framework.Connection
				Dim myCmd As SqlClient.SqlCommand
				Dim myAdapt As New SqlClient.SqlDataAdapter
				Dim myData As New DataTable
				Dim StartDate As Long = Date.Now.Ticks

				' The command gets its own list from a second read. A SqlParameter cannot belong
				' to two parameter collections, and each read creates new objects.
				CacheItem.Parameters = CacheItem.SQLParameters

				Try
					TELRAREL.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
					' A failed open becomes an exception carrying ConnectionError. The catch
					' blocks below pass it to Finalise instead of letting it escape.
					If Not myDB.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(myDB.ConnectionError)
					End If

					myCmd = New SqlClient.SqlCommand With {
						.Connection = myDB.Conn,
						.CommandType = CommandType.StoredProcedure,
						.CommandTimeout = CacheItem.QueryTimeout,
						.CommandText = CacheItem.ProcName
					}
					myCmd.Parameters.AddRange(CacheItem.SQLParameters.ToArray)
					myAdapt.SelectCommand = myCmd

					' Suspends notifications, index maintenance and constraint checks while the
					' adapter fills the table, then applies them once at the end.
					myData.BeginLoadData()
					myAdapt.Fill(myData)
					myData.EndLoadData()

					' MaxRows is nullable, so with no value the comparison is not True and nothing
					' is cut. With MaxRows 500 and 620 rows returned, the first 500 are kept and
					' IsMaxRows is set.
					If myData.Rows.Count > CacheItem.MaxRows Then
						CacheItem.IsMaxRows = True
						myData = (From row In myData.AsEnumerable Take CacheItem.MaxRows.Value).CopyToDataTable
					End If

					CacheItem.MasterData = myData 'assign it

					'Cache the load
					CacheItemList.Add(CacheItem)

					'Log successful execution
					CacheItem.Finalise(Message, StartDate, Nothing, Nothing, Nothing, False)

				Catch sqlEx As SqlException
					' SQL errors and all other errors go into different arguments of Finalise. The
					' item is not added to the cache on either path.
					CacheItem.Finalise(Message, StartDate, Nothing, Nothing, sqlEx, False)
				Catch ex As Exception
					CacheItem.Finalise(Message, StartDate, Nothing, ex, Nothing, False)
				Finally
					' Runs on success and on failure, so the connection and the adapter are
					' released before any return.
					If myDB IsNot Nothing Then
						myDB.CloseConn()
					End If
					myDB.Dispose()
					myAdapt.Dispose()
				End Try

				' On failure the unfiltered item is returned as it is, so ApplyLinq is skipped.
				If Not CacheItem.Success Then Return CacheItem
			End If 'CacheItem.MasterData Is Nothing

			' Also fires on cache hits, because IsMaxRows is stored on the cached item.
			If CacheItem.IsMaxRows Then
				TELRAREL.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(CacheItem)
			End If

			' ApplyLinq returns a new item with its own table, so the cached entry stays complete
			' for the next caller.
			Return CacheItem.ApplyLinq(IsNotSelfEmploymentUS, IsActive, IsNotActive, HasProformaData)
		Finally
			' Runs on every exit, including the early return and exceptions, so the hourglass
			' shown during loading is always hidden.
			TELRAREL.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
		End Try

	End Function

End Class

Public Class CacheExpiry

End Class

''' <summary>
''' One cached table for a TaxReturnID. The four flags are set only on the filtered copies that
''' ApplyLinq returns.
''' </summary>
Public Class CacheItem
	Inherits Framework.CacheItem

	Public Property TaxReturnID As Integer?

	Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
		Get
			Return New List(Of SqlClient.SqlParameter) From {
				DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
			}
		End Get
	End Property

	Public Property IsNotSelfEmploymentUS As Boolean

	Public Property IsActive As Boolean

	Public Property IsNotActive As Boolean

	Public Property HasProformaData As Boolean

	''' <summary>
	''' Rebuilds the four flag parameters and then the TaxReturnID parameter on every read.
	''' </summary>
	Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
		Get
			Dim ListOfSqlParameters As New List(Of SqlClient.SqlParameter) From {
				DAL.Helpers.ParameterHelper.CreateParameter("IsNotSelfEmploymentUS", SqlDbType.Bit, ParameterDirection.Input, IsNotSelfEmploymentUS),
				DAL.Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive),
				DAL.Helpers.ParameterHelper.CreateParameter("IsNotActive", SqlDbType.Bit, ParameterDirection.Input, IsNotActive),
				DAL.Helpers.ParameterHelper.CreateParameter("HasProformaData", SqlDbType.Bit, ParameterDirection.Input, HasProformaData)
			}
			ListOfSqlParameters.AddRange(SQLParameters)
			Return ListOfSqlParameters
		End Get
	End Property

	Public Sub New()
	End Sub

	Public Sub New(ByVal TaxReturnID As Integer?)
		Me.TaxReturnID = TaxReturnID
	End Sub

	''' <summary>
	''' Copies the metadata and the flags into a new item, then fills it with the rows that pass the
	''' flags, or with an empty clone of the table.
	''' </summary>
	Public Function ApplyLinq(ByVal IsNotSelfEmploymentUS As Boolean, ByVal IsActive As Boolean, ByVal IsNotActive As Boolean, ByVal HasProformaData As Boolean) As CacheItem
		'we make a list the cache item(s) for each call on the DB
		'we need to filter out the Rows based on parameters?
		'one DB call could end up with many cache items.
		'when you have a success 18977 we INSERT the Table, then the API CHECKS to see if the correlating cache item has already been loaded, if it hasn't we
		'load it up off the master
		Dim NewCacheItem As New CacheItem(TaxReturnID) With {.IsNotSelfEmploymentUS = IsNotSelfEmploymentUS, .IsActive = IsActive, .IsNotActive = IsNotActive, .HasProformaData = HasProformaData}
		' MasterData is not copied here. It is set below from the filtered rows or from a copy,
		' never from the cached table itself.
		NewCacheItem.CacheItemID = Me.CacheItemID
		NewCacheItem.CacheExpiryMins = Me.CacheExpiryMins
		NewCacheItem.ExpiryDateTime = Me.ExpiryDateTime
		NewCacheItem.ProcName = Me.ProcName
		NewCacheItem.RootName = Me.RootName
		NewCacheItem.RootDisplayName = Me.RootDisplayName
		NewCacheItem.IsMaxRows = Me.IsMaxRows

		If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
			Dim result As IEnumerable(Of DataRow)
			Try
				' Flags combine with AND, and a column is read only when its flag is True.
				' Example: IsActive True with the others False keeps only rows where ISACTIVE is
				' True. Field(Of Boolean) cannot hold DBNull, so a null in a tested column throws
				' when ToList below reads the rows.
				result = From row In MasterData
						 Where (Not NewCacheItem.IsNotSelfEmploymentUS OrElse (NewCacheItem.IsNotSelfEmploymentUS AndAlso row.Field(Of Boolean)(Fields.ISNOTSELFEMPLOYMENTUS))) _
						 AndAlso (Not NewCacheItem.IsActive OrElse (NewCacheItem.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE))) _
						 AndAlso (Not NewCacheItem.IsNotActive OrElse (NewCacheItem.IsNotActive AndAlso row.Field(Of Boolean)(Fields.ISNOTACTIVE))) _
						 AndAlso (Not NewCacheItem.HasProformaData OrElse (NewCacheItem.HasProformaData AndAlso row.Field(Of Boolean)(Fields.HASPROFORMADATA)))
						 Select row
				' Running the query here makes errors from reading the rows surface inside the
				' Try, where they are wrapped. It also stops the Count and CopyToDataTable calls
				' below from filtering the rows again.
				result = result.ToList()
			Catch ex As Exception
				Throw New Exception("Linq filtering exception for TaxSelfEmployment_CodeGen", ex)
			End Try
			' CopyToDataTable throws on an empty sequence, so when no row matches the flags, an
			' empty clone with the same columns is returned.
			If result IsNot Nothing AndAlso result.Count > 0 Then
				NewCacheItem.MasterData = result.CopyToDataTable
			Else
				NewCacheItem.MasterData = MasterData.Clone
			End If
		Else
			' Without filter parameters every row is returned in an independent copy.
			NewCacheItem.MasterData = MasterData.Copy
		End If

		Return NewCacheItem
	End Function

End Class

''' <summary>
''' Column-name constants for this procedure's result set. ApplyLinq reads ISNOTSELFEMPLOYMENTUS,
''' ISACTIVE, ISNOTACTIVE and HASPROFORMADATA from them.
''' </summary>
Public Module Fields
	Public ADVERTISING_USDAMT As String = "ADVERTISING_USDAMT"
	Public BUSINESSNAME As String = "BUSINESSNAME"
	Public CARANDTRUCK_USDAMT As String = "CARANDTRUCK_USDAMT"
	Public CCHCURRENCYTEXT As String = "CCHCURRENCYTEXT"
	Public CCHEXCHANGERATE As String = "CCHEXCHANGERATE"
	Public CCHTAXCOUNTRYCODE As String = "CCHTAXCOUNTRYCODE"
	Public COMMISSIONSANDFEES_USDAMT As String = "COMMISSIONSANDFEES_USDAMT"
	Public CONTRACTLABOR_USDAMT As String = "CONTRACTLABOR_USDAMT"
	Public COUNTY As String = "COUNTY"
	Public CURRENCYCODE As String = "CURRENCYCODE"
	Public DEPLETION_USDAMT As String = "DEPLETION_USDAMT"
	Public EMPLOYEEBENEFITPROGRAMS_USDAMT As String = "EMPLOYEEBENEFITPROGRAMS_USDAMT"
	Public ENTITYID As String = "ENTITYID"
	Public HASOTHEREXPENSE As String = "HASOTHEREXPENSE"
	Public INCOME As String = "INCOME"
	Public INSURANCE_USDAMT As String = "INSURANCE_USDAMT"
	Public ISADDRESSUS As String = "ISADDRESSUS"
	Public ISNOTSELFEMPLOYMENTUS As String = "ISNOTSELFEMPLOYMENTUS"
	Public LEGALANDPROFESSIONALFEES_USDAMT As String = "LEGALANDPROFESSIONALFEES_USDAMT"
	Public MEALSANDENTERTAINMENT_USDAMT As String = "MEALSANDENTERTAINMENT_USDAMT"
	Public PENSIONANDPROFITSHARING_USDAMT As String = "PENSIONANDPROFITSHARING_USDAMT"
	Public POSTCODE As String = "POSTCODE"
	Public RENTOTHER_USDAMT As String = "RENTOTHER_USDAMT"
	Public RENTVEHICLE_USDAMT As String = "RENTVEHICLE_USDAMT"
	Public REPAIRANDMAINTENANCE_USDAMT As String = "REPAIRANDMAINTENANCE_USDAMT"
	Public STREETADDRESS As String = "STREETADDRESS"
	Public SUPPLIES_USDAMT As String = "SUPPLIES_USDAMT"
	Public TAXESANDLICENSES_USDAMT As String = "TAXESANDLICENSES_USDAMT"
	Public TAXRETURNID As String = "TAXRETURNID"
	Public TAXSELFEMPLOYMENTID As String = "TAXSELFEMPLOYMENTID"
	Public TOTALFUNCTIONALCURRENCYEXPENSEAMT As String = "TOTALFUNCTIONALCURRENCYEXPENSEAMT"
	Public TOWN As String = "TOWN"
	Public TRAVEL_USDAMT As String = "TRAVEL_USDAMT"
	Public USDINCOME As String = "USDINCOME"
	Public USSTATECODE As String = "USSTATECODE"
	Public UTILITIES_USDAMT As String = "UTILITIES_USDAMT"
	Public WAGESPAID_USDAMT As String = "WAGESPAID_USDAMT"
	Public ISUS As String = "ISUS"
	Public TOTALFUNCTIONALCURRENCYNETINCOMEAMT As String = "TOTALFUNCTIONALCURRENCYNETINCOMEAMT"
	Public NONUSMORTGAGEINTEREST_USDAMT As String = "NONUSMORTGAGEINTEREST_USDAMT"
	Public OTHERINTEREST_USDAMT As String = "OTHERINTEREST_USDAMT"
	Public CCHTSJTYPENAME As String = "CCHTSJTYPENAME"
	Public ISACTIVE As String = "ISACTIVE"
	Public ISNOTACTIVE As String = "ISNOTACTIVE"
	Public BUSINESSSQFT As String = "BUSINESSSQFT"
	Public HOMESQFT As String = "HOMESQFT"
	Public ISSTARTEDTHISYEARTEXT As String = "ISSTARTEDTHISYEARTEXT"
	Public HASTAXSELFEMPLOYMENTVEHICLE_MATCHANDDELETE As String = "HASTAXSELFEMPLOYMENTVEHICLE_MATCHANDDELETE"
	Public HASTAXSELFEMPLOYMENTVEHICLE_MATCHANDUPDATE As String = "HASTAXSELFEMPLOYMENTVEHICLE_MATCHANDUPDATE"
	Public BUSINESSTEXT_8858 As String = "BUSINESSTEXT_8858"
	Public COMPOSITEENTITYID As String = "COMPOSITEENTITYID"
	Public OFFICE_USDAMT As String = "OFFICE_USDAMT"
	Public BUSINESSACTIVITYCODE As String = "BUSINESSACTIVITYCODE"
	Public LOCALTAX As String = "LOCALTAX"
	Public BUSINESSTEXT_SCHC As String = "BUSINESSTEXT_SCHC"
	Public HASPROFORMADATA As String = "HASPROFORMADATA"
	Public USEDHOME_ISYES As String = "USEDHOME_ISYES"
	Public EXCHANGERATE As String = "EXCHANGERATE"
	Public STARTDATEUSTEXT As String = "STARTDATEUSTEXT"
	Public COMPOSITETOTALUSDNETINCOMEAMT As String = "COMPOSITETOTALUSDNETINCOMEAMT"
End Module
End Namespace
