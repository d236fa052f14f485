' Reads, saves and deletes tax capital gain records through stored procedures, and keeps read
' results in an in-memory list of cache items that carry expiry times. Get first drops expired
' entries and then reuses a cached entry whose ID matches. Otherwise it runs the query, caps the
' row count, stores the new entry and returns what ApplyLinq gives back. Save and Delete follow
' one sequence: refuse when row security is on and no WebUID is given, check the user's role and
' row permissions, snapshot the prior record for the change log, run the procedure, then expire
' related caches. Connection and SQL errors inside the database step are caught and reported
' through Finalise on the returned object.
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxCapitalGain
	''' <summary>
	''' Each instance owns its own cache list and uses the credentials passed to its constructor for
	''' every connection it opens.
	''' </summary>
	Public Class API

#Region "CacheItemList"

		''' <summary>
		''' Within this class, only Get reads, prunes and adds to this collection; each entry's
		''' ExpiryDateTime decides when Get drops it.
		''' </summary>
		Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)

		Friend Property CacheName As String = "TaxCapitalGain"


		''' <summary>
		''' True only when exactly one cached entry has this CacheItemID, so both "no match" and
		''' "two entries sharing an ID" give False.
		''' </summary>
		Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
			Get
				Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
			End Get
		End Property

#End Region

#Region "Constructors"

		''' <summary>
		''' Get, Save and Delete all open their connections with these credentials.
		''' </summary>
		Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

		Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

#End Region

		''' <summary>
		''' The CacheItem built from TaxCapitalGainID is only a template. It is returned as-is on
		''' early exits, swapped for a matching cached entry, or filled from the database when
		''' nothing matches.
		''' </summary>
		Public Function [Get](Optional ByVal TaxCapitalGainID As Integer? = Nothing, Optional ByVal WebUID As Integer? = Nothing) As CacheItem

			Dim _cacheitem As New CacheItem(TaxCapitalGainID)
			With _cacheitem
				.ProcName = "usp_GetTaxCapitalGain"
				.RootName = "TaxCapitalGain"
				.RootDisplayName = "TaxCapitalGain"

				Dim CompositeUserName As String = Nothing

				' The activity time is stamped on every call, before any security check can return
				' early.
				RENNONOR.LastActivityDateTime = Date.Now

				Try

					' With row security on, an anonymous call is finalised with its last flag set
					' to True and returned without any query, so its MasterData stays Nothing.
					If RENNONOR.IsRowSecurity Then
						If WebUID Is Nothing Then
							.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
							Return _cacheitem
						End If
					End If

					If WebUID IsNot Nothing Then
						' A failed user lookup ends the call with that lookup's
						' ExtendedErrorMessage. On success, the first row's CompositeUserName is
						' passed to every later Finalise.
						Dim dbuser As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
						If dbuser.Success = False Then
							.Finalise(CompositeUserName, Nothing, dbuser.ExtendedErrorMessage, Nothing, Nothing, False)
							Return _cacheitem
						End If
						CompositeUserName = dbuser.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
					End If

					' Cycles the collection once over a snapshot of its count, re-adding only
					' unexpired items. For example, with three entries of which one has expired,
					' three takes and two re-adds leave two entries. A TryTake that finds the
					' collection empty adds nothing back.
					For n = 1 To Me.CacheItemList.Count
						Dim taken As CacheItem = Nothing
						If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
					Next

					' Newest expiry is tried first, so the freshest matching entry wins. In both
					' branches an entry is reused only when its TaxCapitalGainID is an exact
					' match.
					For Each cacheitem In (From item In Me.CacheItemList Order By item.ExpiryDateTime Descending)
						If cacheitem.IsMaxRows Then
							If GeneralHelpers.ExactMatch(cacheitem.TaxCapitalGainID, TaxCapitalGainID) = False Then Continue For
							_cacheitem = cacheitem
							Exit For
						Else
							If GeneralHelpers.ExactMatch(cacheitem.TaxCapitalGainID, TaxCapitalGainID) Then
								_cacheitem = cacheitem
								Exit For
							End If
						End If
					Next

					' MasterData is still Nothing only when no cached entry replaced the template,
					' which means the database must be queried.
					If _cacheitem.MasterData Is Nothing Then

						' The ID comes from the current tick count. Timeout, expiry minutes and
						' row cap are all looked up by the GetTaxCapitalGain procedure key.
						_cacheitem.CacheItemID = Date.Now.Ticks
						_cacheitem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.StoredProcs.GetTaxCapitalGain)
						_cacheitem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.StoredProcs.GetTaxCapitalGain)
						_cacheitem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.StoredProcs.GetTaxCapitalGain)

						Dim dbconn As New DAL.Framework.Connection
						Dim da As Microsoft.Data.SqlClient.SqlCommand
						Dim sqlda As New Microsoft.Data.SqlClient.SqlDataAdapter
						Dim dt As New DataTable
						Dim timestamp As Long = Date.Now.Ticks

						_cacheitem.Parameters = _cacheitem.SQLParameters

						Try
							' The hourglass is shown only on a database trip, but the outer
							' Finally hides it on every path, cache hits included.
							RENNONOR.ShowDALHourGlass?.Invoke()
							' OpenConn reports failure by returning False, so it is turned into an
							' exception that lands in the general Catch below.
							If dbconn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(dbconn.ConnectionError)

							da = New Microsoft.Data.SqlClient.SqlCommand With {
								.Connection = dbconn.Conn,
								.CommandType = CommandType.StoredProcedure,
								.CommandTimeout = _cacheitem.QueryTimeout,
								.CommandText = _cacheitem.ProcName
							}

							da.Parameters.AddRange(_cacheitem.SQLParameters.ToArray)

							sqlda.SelectCommand = da

							' Wrapping Fill in BeginLoadData/EndLoadData suspends notifications,
							' index maintenance and constraints while rows are loaded.
							dt.BeginLoadData()
							sqlda.Fill(dt)
							dt.EndLoadData()

							Dim rows As Integer = dt.Rows.Count
							' Keeps only the first MaxRows rows and flags the entry. With MaxRows
							' 500 and 750 rows returned, IsMaxRows becomes True and 500 rows are
							' kept.
							If rows > _cacheitem.MaxRows Then
								_cacheitem.IsMaxRows = True
								dt = (From row In dt Take _cacheitem.MaxRows).CopyToDataTable
							End If

							_cacheitem.MasterData = dt
							' Only a successful fill reaches this Add, so a failed query is never
							' cached and the next call retries the database.
							Me.CacheItemList.Add(_cacheitem)
							_cacheitem.Finalise(CompositeUserName, timestamp, Nothing, Nothing, Nothing, False)

						Catch sqlex As Microsoft.Data.SqlClient.SqlException
							_cacheitem.Finalise(CompositeUserName, timestamp, Nothing, Nothing, sqlex, False)
						Catch ex As Exception
							_cacheitem.Finalise(CompositeUserName, timestamp, Nothing, ex, Nothing, False)
						Finally
							' Runs on every outcome, closing and disposing the connection and
							' disposing the adapter.
							If dbconn IsNot Nothing Then
								dbconn.CloseConn()
							End If
							dbconn.Dispose()
							sqlda.Dispose()
						End Try

						' A failed fill returns here, skipping both the max-rows handler and
						' ApplyLinq.
						If _cacheitem.Success = False Then Return _cacheitem

					End If

					' This handler also fires for a cache hit whose entry was truncated when first
					' filled.
					If _cacheitem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(_cacheitem)

					' The caller receives ApplyLinq's return value for this WebUID, not the cached
					' entry directly.
					Return _cacheitem.ApplyLinq(WebUID)

				Finally
					RENNONOR.HideDALHourGlass?.Invoke()
				End Try

			End With

		End Function


		''' <summary>
		''' A TaxCapitalGainID of Nothing means insert, and any value means update. ClientID is used
		''' only for the row-security check, while WebUID also goes to the procedure as a parameter.
		''' </summary>
		Public Function Save(
			ByVal TaxCapitalGainID As Integer?,
			ByVal TaxReturnID As Integer?,
			ByVal TSJTypeID As Integer?,
			ByVal CountryID As Integer?,
			ByVal ShareName As String,
			ByVal ShareQty As Decimal?,
			ByVal PurchaseDate As Date?,
			ByVal SaleDate As Date?,
			ByVal CurrencyID As Integer?,
			ByVal PurchasePrice As Decimal?,
			ByVal SalePrice As Decimal?,
			Optional ByVal WebUID As Integer? = Nothing,
			Optional ByVal ClientID As Integer? = Nothing
						) As DAL.Framework.ProcResult

			Dim param As New List(Of Microsoft.Data.SqlClient.SqlParameter)
			Dim CompositeUserName As String = Nothing

			Dim IsUpdate As Boolean = TaxCapitalGainID IsNot Nothing
			' Starts from the global change-log flag; a WebUID lookup below replaces it with the
			' user's own flag.
			Dim HasChangeLog As Boolean = RENNONOR.HasChangeLog

			RENNONOR.LastActivityDateTime = Date.Now

			Try

				' InputOutput lets the procedure write back the saved record's ID, which is read
				' after ExecuteNonQuery.
				param.Add(DAL.Helpers.ParameterHelper.CreateParameter(Fields.TAXCAPITALGAINID, SqlDbType.Int, ParameterDirection.InputOutput, TaxCapitalGainID))
				param.Add(DAL.Helpers.ParameterHelper.CreateParameter(Fields.TAXRETURNID, SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
				param.Add(DAL.Helpers.ParameterHelper.CreateParameter(Fields.TSJTYPEID, SqlDbType.Int, ParameterDirection.Input, TSJTypeID))
				param.Add(DAL.Helpers.ParameterHelper.CreateParameter(Fields.COUNTRYID, SqlDbType.Int, ParameterDirection.Input, CountryID))
				param.Add(DAL.Helpers.ParameterHelper.CreateParameter(Fields.SHARENAME, SqlDbType.VarChar, ParameterDirection.Input, ShareName))
				param.Add(DAL.Helpers.ParameterHelper.CreateParameter(Fields.SHAREQTY, SqlDbType.Decimal, ParameterDirection.Input, ShareQty))
				param.Add(DAL.Helpers.ParameterHelper.CreateParameter(Fields.PURCHASEDATE, SqlDbType.Date, ParameterDirection.Input, PurchaseDate))
				param.Add(DAL.Helpers.ParameterHelper.CreateParameter(Fields.SALEDATE, SqlDbType.Date, ParameterDirection.Input, SaleDate))
				param.Add(DAL.Helpers.ParameterHelper.CreateParameter(Fields.CURRENCYID, SqlDbType.Int, ParameterDirection.Input, CurrencyID))
				param.Add(DAL.Helpers.ParameterHelper.CreateParameter(Fields.PURCHASEPRICE, SqlDbType.Decimal, ParameterDirection.Input, PurchasePrice))
				param.Add(DAL.Helpers.ParameterHelper.CreateParameter(Fields.SALEPRICE, SqlDbType.Decimal, ParameterDirection.Input, SalePrice))

				param.Add(DAL.Helpers.ParameterHelper.CreateParameter(Fields.WEBUID, SqlDbType.Int, ParameterDirection.Input, WebUID))

				Dim result As New Framework.ProcResult With {
					.ProcName = "usp_SaveTaxCapitalGain",
					.RootName = "TaxCapitalGain",
					.Parameters = param,
					.ProcType = Constants.Enums.ProcType.SAVE
				}

				' Same anonymous-call refusal as in Get; no parameters are sent and nothing is
				' written.
				If RENNONOR.IsRowSecurity Then
					If WebUID Is Nothing Then
						result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
						Return result
					End If
				End If

				If WebUID IsNot Nothing Then
					Dim _cacheitem As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
					If _cacheitem.Success = False Then
						result.Finalise(CompositeUserName, Nothing, _cacheitem.ExtendedErrorMessage, Nothing, Nothing, False)
						Return result
					End If
					CompositeUserName = _cacheitem.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
					' When a WebUID is given, the user's own change-log flag replaces the global
					' RENNONOR.HasChangeLog.
					HasChangeLog = _cacheitem.Data.Rows(0).Field(Of Boolean)(Silos.DBUser_DALSecurity.Fields.HASCHANGELOG)

					' Role check for the TAXCAPITALGAIN table using the user's USERROLEID; an
					' empty result means no full access and the save is refused.
					_cacheitem = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(Constants.Enums.RoleSecurityTable.TAXCAPITALGAIN, _cacheitem.Data.Rows(0).Field(Of Integer)(Silos.DBUser_DALSecurity.Fields.USERROLEID))
					If _cacheitem.Success = False Then
						result.Finalise(CompositeUserName, Nothing, _cacheitem.ExtendedErrorMessage, Nothing, Nothing, False)
						Return result
					End If
					If GeneralHelpers.IsEmpty(_cacheitem.Data) Then
						result.Finalise(CompositeUserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
						Return result
					End If

					' Row security is checked against ClientID; an empty result refuses the save
					' before anything is written.
					_cacheitem = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
					If _cacheitem.Success = False Then
						result.Finalise(CompositeUserName, Nothing, _cacheitem.ExtendedErrorMessage, Nothing, Nothing, False)
						Return result
					End If
					If GeneralHelpers.IsEmpty(_cacheitem.Data) Then
						result.Finalise(CompositeUserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
						Return result
					End If

				End If

				' Shown only after all security checks pass, but the outer Finally hides it on
				' early returns too.
				RENNONOR.ShowDALHourGlass?.Invoke()

#Region "Changelog"

				' The helper is told whether this is an update, which Compare and ChangeText can
				' use.
				Dim changelogHelper As New DAL.Helpers.ChangeLogHelper(IsUpdate, False, False)

				Dim _cacheitem_prior As CacheItem = Nothing
				Dim dbTaxReturnID As Integer?
				Dim TaxReturnFullName As String = Nothing

				Dim dbTaxCapitalGainID As Integer?
				Dim dbTaxReturn_dbID As Integer?
				Dim dbTSJTypeID As Integer?
				Dim dbCountryID As Integer?
				Dim dbShareName As String = Nothing
				Dim dbShareQty As Decimal?
				Dim dbPurchaseDate As Date?
				Dim dbSaleDate As Date?
				Dim dbCurrencyID As Integer?
				Dim dbPurchasePrice As Decimal?
				Dim dbSalePrice As Decimal?

				If HasChangeLog Then

					' The prior row is read before the save so old values can be compared. On an
					' insert none are read, so every db value stays Nothing and each Compare sees
					' the new value against Nothing.
					If IsUpdate Then
						_cacheitem_prior = RENNONOR.DataLayer.TaxCapitalGain.Get(TaxCapitalGainID, WebUID)
						If _cacheitem_prior.Success = False Then
							result.Finalise(Nothing, Nothing, _cacheitem_prior.ExtendedErrorMessage, Nothing, Nothing, False)
							Return result
						End If
						' If the prior read returns no row, the db values also stay Nothing, and
						' the compare then treats the save like an insert.
						If GeneralHelpers.IsNotEmpty(_cacheitem_prior.Data) Then
							dbTaxCapitalGainID = _cacheitem_prior.Data.Rows(0).Field(Of Integer?)(Fields.TAXCAPITALGAINID)
							dbTaxReturn_dbID = _cacheitem_prior.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
							dbTSJTypeID = _cacheitem_prior.Data.Rows(0).Field(Of Integer?)(Fields.TSJTYPEID)
							dbCountryID = _cacheitem_prior.Data.Rows(0).Field(Of Integer?)(Fields.COUNTRYID)
							dbShareName = _cacheitem_prior.Data.Rows(0).Field(Of String)(Fields.SHARENAME)
							dbShareQty = _cacheitem_prior.Data.Rows(0).Field(Of Decimal?)(Fields.SHAREQTY)
							dbPurchaseDate = _cacheitem_prior.Data.Rows(0).Field(Of Date?)(Fields.PURCHASEDATE)
							dbSaleDate = _cacheitem_prior.Data.Rows(0).Field(Of Date?)(Fields.SALEDATE)
							dbCurrencyID = _cacheitem_prior.Data.Rows(0).Field(Of Integer?)(Fields.CURRENCYID)
							dbPurchasePrice = _cacheitem_prior.Data.Rows(0).Field(Of Decimal?)(Fields.PURCHASEPRICE)
							dbSalePrice = _cacheitem_prior.Data.Rows(0).Field(Of Decimal?)(Fields.SALEPRICE)
						End If
					End If

					' Note: the Name fields capture any cascading changes to the relevant tables

					changelogHelper.Compare(Of Integer?)("TaxCapitalGainID", TaxCapitalGainID, dbTaxCapitalGainID, Nothing, Nothing, False)
					changelogHelper.Compare(Of Integer?)("TaxReturnID", TaxReturnID, dbTaxReturn_dbID, Nothing, Nothing, False)
					' ID fields also carry display names, looked up separately for the new and the
					' old ID. SafeRows with ?. yields Nothing when a lookup returns no row.
					changelogHelper.Compare(Of Integer?)("Taxpayer/Spouse/Joint", TSJTypeID, dbTSJTypeID, If(TSJTypeID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TSJType.Get(TSJTypeID, False, WebUID).Data, 0)?.Field(Of String)(Silos.TSJType.Fields.TSJTYPENAME)), If(dbTSJTypeID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TSJType.Get(dbTSJTypeID, False, WebUID).Data, 0)?.Field(Of String)(Silos.TSJType.Fields.TSJTYPENAME)), False)
					changelogHelper.Compare(Of Integer?)("Country", CountryID, dbCountryID, If(CountryID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Country.Get(CountryID, False, False, False, WebUID).Data, 0)?.Field(Of String)(Silos.Country.Fields.COUNTRYNAME)), If(dbCountryID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Country.Get(dbCountryID, False, False, False, WebUID).Data, 0)?.Field(Of String)(Silos.Country.Fields.COUNTRYNAME)), False)
					changelogHelper.Compare(Of String)("Share Name", ShareName, dbShareName, Nothing, Nothing, False)
					changelogHelper.Compare(Of Decimal?)("No of Shares", ShareQty, dbShareQty, Nothing, Nothing, False)
					' Both date compares pass True as their last argument, unlike every other
					' field.
					changelogHelper.Compare(Of Date?)("Purchase Date", PurchaseDate, dbPurchaseDate, Nothing, Nothing, True)
					changelogHelper.Compare(Of Date?)("Sale Date", SaleDate, dbSaleDate, Nothing, Nothing, True)
					changelogHelper.Compare(Of Integer?)("Currency", CurrencyID, dbCurrencyID, If(CurrencyID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Currency.Get(CurrencyID, False, False, WebUID).Data, 0)?.Field(Of String)(Silos.Currency.Fields.CURRENCYCODE)), If(dbCurrencyID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Currency.Get(dbCurrencyID, False, False, WebUID).Data, 0)?.Field(Of String)(Silos.Currency.Fields.CURRENCYCODE)), False)
					changelogHelper.Compare(Of Decimal?)("Purchase Price", PurchasePrice, dbPurchasePrice, Nothing, Nothing, False)
					changelogHelper.Compare(Of Decimal?)("Sale Price", SalePrice, dbSalePrice, Nothing, Nothing, False)

				End If

#End Region

				Dim dbconn As New DAL.Framework.Connection
				Dim timestamp As Long = Date.Now.Ticks

				Try
					If dbconn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(dbconn.ConnectionError)
					' The timeout is looked up by the SaveTaxCapitalGain procedure key, while the
					' command text comes from result.ProcName.
					Dim da As New Microsoft.Data.SqlClient.SqlCommand With {.Connection = dbconn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.StoredProcs.SaveTaxCapitalGain), .CommandText = result.ProcName}
					da.Parameters.AddRange(param.ToArray)
					da.ExecuteNonQuery()

					' The lookup uses the literal name "@TaxCapitalGainID", so the parameter that
					' Fields.TAXCAPITALGAINID creates must carry that name. A DBNull output is
					' treated as a failed save.
					If da.Parameters("@TaxCapitalGainID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TaxCapitalGainID")
					result.ReturnValue = DirectCast(da.Parameters("@TaxCapitalGainID").Value, Integer?)

					' The web cache expiry record is written only when not running as web.
					If RENNONOR.IsWeb = False Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.StoredProcs.SaveTaxCapitalGain)

					result.Finalise(CompositeUserName, timestamp, Nothing, Nothing, Nothing, False)
				Catch sqlex As Microsoft.Data.SqlClient.SqlException
					result.Finalise(CompositeUserName, timestamp, Nothing, Nothing, sqlex, False)
				Catch ex As Exception
					result.Finalise(CompositeUserName, timestamp, Nothing, ex, Nothing, False)
				Finally

					' Runs whether the save succeeded or failed, and before the change-log re-read
					' below.
					CacheExpiry.ExpireSaveRelatedCache()

					' The change log is written only when it is enabled, the save succeeded and
					' the helper found differences. The saved record is re-read by its returned ID
					' to get its full name and TaxReturnID, and the action is Update or Add
					' according to IsUpdate.
					If HasChangeLog AndAlso result.Success AndAlso changelogHelper.HasChanges Then
						Dim _cacheitem_new = RENNONOR.DataLayer.TaxCapitalGain.Get(result.ReturnValue, WebUID)
						dbTaxReturnID = GeneralHelpers.SafeRows(_cacheitem_new.Data, 0)?.Field(Of Integer?)(Fields.TAXRETURNID)
						If dbTaxReturnID IsNot Nothing Then TaxReturnFullName = GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxReturn_Simple.Get(dbTaxReturnID, WebUID).Data, 0)?.Field(Of String)(Silos.TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
						RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(IsUpdate, Constants.Enums.ChangeLogActions.Update, Constants.Enums.ChangeLogActions.Add), changelogHelper.ChangeText, result.ReturnValue, GeneralHelpers.SafeRows(_cacheitem_new.Data, 0)?.Field(Of String)(Fields.TAXCAPITALGAINFULLNAME), dbTaxReturnID, TaxReturnFullName, Constants.Enums.DBTable.TAXCAPITALGAIN, WebUID, Nothing, Nothing)
					End If

					'cleanup

					If dbconn IsNot Nothing Then
						' Closes and disposes the connection on every outcome, after the change
						' log has been written.
						dbconn.CloseConn()
					End If
					dbconn.Dispose()

				End Try

				Return result

			Finally
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try

		End Function


		''' <summary>
		''' Uses the same refusal and security checks as Save. ClientID feeds only the row-security
		''' check.
		''' </summary>
		Public Function Delete(ByVal TaxCapitalGainID As Integer?, Optional ByVal WebUID As Integer? = Nothing, Optional ByVal ClientID As Integer? = Nothing) As DAL.Framework.ProcResult

			Dim param As New List(Of Microsoft.Data.SqlClient.SqlParameter)
			Dim CompositeUserName As String = Nothing
			Dim HasChangeLog As Boolean = RENNONOR.HasChangeLog

			RENNONOR.LastActivityDateTime = Date.Now

			Try

				' Unlike Save, the ID here is input only because nothing is returned from the
				' procedure.
				param.Add(DAL.Helpers.ParameterHelper.CreateParameter(Fields.TAXCAPITALGAINID, SqlDbType.Int, ParameterDirection.Input, TaxCapitalGainID))
				param.Add(DAL.Helpers.ParameterHelper.CreateParameter(Fields.WEBUID, SqlDbType.Int, ParameterDirection.Input, WebUID))

				Dim result As New Framework.ProcResult With {
					.ProcName = "usp_DeleteTaxCapitalGain",
					.RootName = "TaxCapitalGain",
					.Parameters = param,
					.ProcType = Constants.Enums.ProcType.DELETE
				}

				If RENNONOR.IsRowSecurity Then
					If WebUID Is Nothing Then
						result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
						Return result
					End If
				End If

				If WebUID IsNot Nothing Then
					Dim _cacheitem As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
					If _cacheitem.Success = False Then
						result.Finalise(CompositeUserName, Nothing, _cacheitem.ExtendedErrorMessage, Nothing, Nothing, False)
						Return result
					End If
					CompositeUserName = _cacheitem.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
					HasChangeLog = _cacheitem.Data.Rows(0).Field(Of Boolean)(Silos.DBUser_DALSecurity.Fields.HASCHANGELOG)

					_cacheitem = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(Constants.Enums.RoleSecurityTable.TAXCAPITALGAIN, _cacheitem.Data.Rows(0).Field(Of Integer)(Silos.DBUser_DALSecurity.Fields.USERROLEID))
					If _cacheitem.Success = False Then
						result.Finalise(CompositeUserName, Nothing, _cacheitem.ExtendedErrorMessage, Nothing, Nothing, False)
						Return result
					End If
					If GeneralHelpers.IsEmpty(_cacheitem.Data) Then
						result.Finalise(CompositeUserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
						Return result
					End If

					_cacheitem = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
					If _cacheitem.Success = False Then
						result.Finalise(CompositeUserName, Nothing, _cacheitem.ExtendedErrorMessage, Nothing, Nothing, False)
						Return result
					End If
					If GeneralHelpers.IsEmpty(_cacheitem.Data) Then
						result.Finalise(CompositeUserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
						Return result
					End If

				End If

				' Shown after the security checks; the outer Finally hides it on every exit.
				RENNONOR.ShowDALHourGlass?.Invoke()

#Region "Changelog"

				' Flags the helper for a delete rather than an update.
				Dim changelogHelper As New DAL.Helpers.ChangeLogHelper(False, True, False)

				Dim _cacheitem_prior As CacheItem = Nothing
				Dim dbTaxReturnID As Integer?
				Dim TaxReturnFullName As String = Nothing

				Dim dbTaxCapitalGainID As Integer?
				Dim dbTaxReturn_dbID As Integer?
				Dim dbTSJTypeID As Integer?
				Dim dbCountryID As Integer?
				Dim dbShareName As String = Nothing
				Dim dbShareQty As Decimal?
				Dim dbPurchaseDate As Date?
				Dim dbSaleDate As Date?
				Dim dbCurrencyID As Integer?
				Dim dbPurchasePrice As Decimal?
				Dim dbSalePrice As Decimal?

				If HasChangeLog Then

					' The prior record must be read before the procedure runs, because the row is
					' gone afterwards. A failed read aborts the call before anything is deleted.
					_cacheitem_prior = RENNONOR.DataLayer.TaxCapitalGain.Get(TaxCapitalGainID, WebUID)
					If _cacheitem_prior.Success = False Then
						result.Finalise(Nothing, Nothing, _cacheitem_prior.ExtendedErrorMessage, Nothing, Nothing, False)
						Return result
					End If

					' The TaxReturnID and its full name are captured now, for the change-log entry
					' written after the delete.
					dbTaxReturnID = GeneralHelpers.SafeRows(_cacheitem_prior.Data, 0)?.Field(Of Integer?)(Fields.TAXRETURNID)
					If dbTaxReturnID IsNot Nothing Then TaxReturnFullName = GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxReturn_Simple.Get(dbTaxReturnID, WebUID).Data, 0)?.Field(Of String)(Silos.TaxReturn_Simple.Fields.TAXRETURNFULLNAME)

					' Each Compare below passes Nothing as the new value, so the change text
					' records the old value of every field. If the prior read finds no row,
					' nothing is compared and no change log is written.
					If GeneralHelpers.IsNotEmpty(_cacheitem_prior.Data) Then

						dbTaxCapitalGainID = _cacheitem_prior.Data.Rows(0).Field(Of Integer?)(Fields.TAXCAPITALGAINID)
						dbTaxReturn_dbID = _cacheitem_prior.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
						dbTSJTypeID = _cacheitem_prior.Data.Rows(0).Field(Of Integer?)(Fields.TSJTYPEID)
						dbCountryID = _cacheitem_prior.Data.Rows(0).Field(Of Integer?)(Fields.COUNTRYID)
						dbShareName = _cacheitem_prior.Data.Rows(0).Field(Of String)(Fields.SHARENAME)
						dbShareQty = _cacheitem_prior.Data.Rows(0).Field(Of Decimal?)(Fields.SHAREQTY)
						dbPurchaseDate = _cacheitem_prior.Data.Rows(0).Field(Of Date?)(Fields.PURCHASEDATE)
						dbSaleDate = _cacheitem_prior.Data.Rows(0).Field(Of Date?)(Fields.SALEDATE)
						dbCurrencyID = _cacheitem_prior.Data.Rows(0).Field(Of Integer?)(Fields.CURRENCYID)
						dbPurchasePrice = _cacheitem_prior.Data.Rows(0).Field(Of Decimal?)(Fields.PURCHASEPRICE)
						dbSalePrice = _cacheitem_prior.Data.Rows(0).Field(Of Decimal?)(Fields.SALEPRICE)

						' Note: the Name fields capture any cascading changes to the relevant tables

						changelogHelper.Compare(Of Integer?)("TaxCapitalGainID", Nothing, dbTaxCapitalGainID, Nothing, Nothing, False)
						changelogHelper.Compare(Of Integer?)("TaxReturnID", Nothing, dbTaxReturn_dbID, Nothing, Nothing, False)
						changelogHelper.Compare(Of Integer?)("Taxpayer/Spouse/Joint", Nothing, dbTSJTypeID, Nothing, If(dbTSJTypeID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TSJType.Get(dbTSJTypeID, False, WebUID).Data, 0)?.Field(Of String)(Silos.TSJType.Fields.TSJTYPENAME)), False)
						changelogHelper.Compare(Of Integer?)("Country", Nothing, dbCountryID, Nothing, If(dbCountryID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Country.Get(dbCountryID, False, False, False, WebUID).Data, 0)?.Field(Of String)(Silos.Country.Fields.COUNTRYNAME)), False)
						changelogHelper.Compare(Of String)("Share Name", Nothing, dbShareName, Nothing, Nothing, False)
						changelogHelper.Compare(Of Decimal?)("No of Shares", Nothing, dbShareQty, Nothing, Nothing, False)
						changelogHelper.Compare(Of Date?)("Purchase Date", Nothing, dbPurchaseDate, Nothing, Nothing, True)
						changelogHelper.Compare(Of Date?)("Sale Date", Nothing, dbSaleDate, Nothing, Nothing, True)
						changelogHelper.Compare(Of Integer?)("Currency", Nothing, dbCurrencyID, Nothing, If(dbCurrencyID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Currency.Get(dbCurrencyID, False, False, WebUID).Data, 0)?.Field(Of String)(Silos.Currency.Fields.CURRENCYCODE)), False)
						changelogHelper.Compare(Of Decimal?)("Purchase Price", Nothing, dbPurchasePrice, Nothing, Nothing, False)
						changelogHelper.Compare(Of Decimal?)("Sale Price", Nothing, dbSalePrice, Nothing, Nothing, False)

					End If

				End If

#End Region

				Dim dbconn As New DAL.Framework.Connection
				Dim timestamp As Long = Date.Now.Ticks

				Try
					If dbconn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(dbconn.ConnectionError)
					Dim da As New Microsoft.Data.SqlClient.SqlCommand With {.Connection = dbconn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.StoredProcs.DeleteTaxCapitalGain), .CommandText = result.ProcName}
					da.Parameters.AddRange(param.ToArray)

					' Runs the delete; the change log below is written only after it returns
					' without error.
					da.ExecuteNonQuery()

					' The web cache expiry record is written only when not running as web,
					' mirroring Save.
					If RENNONOR.IsWeb = False Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.StoredProcs.DeleteTaxCapitalGain)

					' The change-log entry uses the ID and full name captured before the delete.
					' Because it sits inside the Try, an exception from this save is caught below
					' and reported through the result even though the delete has already run.
					If HasChangeLog AndAlso GeneralHelpers.IsNotEmpty(_cacheitem_prior.Data) Then RENNONOR.DataLayer.ChangeLog.Save(Nothing, Constants.Enums.ChangeLogActions.Delete, changelogHelper.ChangeText, dbTaxCapitalGainID, _cacheitem_prior.Data.Rows(0).Field(Of String)(Fields.TAXCAPITALGAINFULLNAME), dbTaxReturnID, TaxReturnFullName, Constants.Enums.DBTable.TAXCAPITALGAIN, WebUID, Nothing, Nothing)

					result.Finalise(CompositeUserName, timestamp, Nothing, Nothing, Nothing, False)

				Catch sqlex As Microsoft.Data.SqlClient.SqlException
					result.Finalise(CompositeUserName, timestamp, Nothing, Nothing, sqlex, False)
				Catch ex As Exception
					result.Finalise(CompositeUserName, timestamp, Nothing, ex, Nothing, False)
				Finally

					' Runs on every outcome, before the connection is closed.
					CacheExpiry.ExpireDeleteRelatedCache()

					'cleanup

					If dbconn IsNot Nothing Then
						dbconn.CloseConn()
					End If
					dbconn.Dispose()

				End Try

				Return result

			Finally
				' Hides the hourglass on every exit, including the early security returns that
				' never showed it.
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try

		End Function

	End Class
End Namespace
