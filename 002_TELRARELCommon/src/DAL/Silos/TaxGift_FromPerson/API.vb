' Saves one gift row through the usp_SaveTaxGift_FromPerson stored procedure after checking the
' caller's rights, and records a change log entry for what changed. Save builds the SQL
' parameters, then, when a WebUID is given, loads the user and checks role access and row access,
' stopping with a failed ProcResult at the first check that fails. When change logging is on, it
' reads the stored row and compares each field, turning lookup IDs into display text, before
' running the procedure on a new connection. Whether or not the save succeeds, related caches are
' cleared through CacheExpiry, and the change log is written only after a successful save that
' changed something.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxGift_FromPerson

	Public Class API

#Region " Methods "

		''' <summary>
		''' Class to provide Data Access for the TaxGift_FromPerson table to the Application.
		''' </summary>
		''' <remarks></remarks>
		Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

		''' <summary>
		''' Cached entries for this table; CacheExists searches it by CacheItemID, and CacheExpiry
		''' empties such lists after saves.
		''' </summary>
		Friend Property CacheItemList As New BlockingCollection(Of DAL.Framework.CacheItem)

		''' <summary>
		''' Name of this table's cache.
		''' </summary>
		Friend Property CacheName As String = "TaxGift_FromPerson"

		''' <summary>
		''' Does the cache entry of the passed Parameter Exist?
		''' </summary>
		Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
			Get
				' True only when exactly one entry has this ID, so no match and duplicate matches
				' both give False.
				Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
			End Get
		End Property

		''' <summary>
		''' Keeps the credentials that Save later uses to open its own connection on every call.
		''' </summary>
		Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
			'store this for later
			_appDbCredentials = appDbCredentials
		End Sub

		''' <summary>
		''' A Nothing TaxGiftID means an insert, and any value means an update of that row. ClientID
		''' is not sent to the procedure and is used only by the row security check.
		''' </summary>
		Public Function Save(ByVal TaxGiftID As Integer?, ByVal TaxReturnID As Integer?, ByVal TSJTypeID As Integer?, ByVal CurrencyID As Integer?, ByVal GiftAmt As Decimal?, ByVal GiftDate As Date?, ByVal GiftDesc As String, ByVal GiftToFromText As String, ByVal TaxRelationshipID As Integer?, ByVal OtherRelationshipText As String, ByVal GiftReasonText As String, Optional ByVal WebUID As Integer? = Nothing, Optional ByVal ClientID As Integer? = Nothing) As DAL.Framework.ProcResult

			Dim parameters As New List(Of SqlParameter)
			Dim compositeUserName As String = Nothing
			' Drives the change log in two places: it selects whether the old row is read, and
			' whether the log entry is saved as 2 (update) or 1 (insert).
			Dim isUpdate As Boolean = TaxGiftID IsNot Nothing
			' Global default for change logging, which is replaced by the user's own flag when a
			' WebUID is given.
			Dim hasLogChange As Boolean = RENNONOR.HasChangeLog
			' Set on every call, before any check can fail.
			RENNONOR.LastActivityDateTime = Date.Now

			Try

				'create parameters
				parameters.Add(Helpers.ParameterHelper.CreateParameter("TaxGiftID", SqlDbType.Int, ParameterDirection.InputOutput, TaxGiftID))
				parameters.Add(Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
				parameters.Add(Helpers.ParameterHelper.CreateParameter("TSJTypeID", SqlDbType.Int, ParameterDirection.Input, TSJTypeID))
				parameters.Add(Helpers.ParameterHelper.CreateParameter("CurrencyID", SqlDbType.Int, ParameterDirection.Input, CurrencyID))
				parameters.Add(Helpers.ParameterHelper.CreateParameter("GiftAmt", SqlDbType.Decimal, ParameterDirection.Input, GiftAmt))
				parameters.Add(Helpers.ParameterHelper.CreateParameter("GiftDate", SqlDbType.Date, ParameterDirection.Input, GiftDate))
				parameters.Add(Helpers.ParameterHelper.CreateParameter("GiftDesc", SqlDbType.VarChar, ParameterDirection.Input, GiftDesc))
				parameters.Add(Helpers.ParameterHelper.CreateParameter("GiftToFromText", SqlDbType.VarChar, ParameterDirection.Input, GiftToFromText))
				parameters.Add(Helpers.ParameterHelper.CreateParameter("TaxRelationshipID", SqlDbType.Int, ParameterDirection.Input, TaxRelationshipID))
				parameters.Add(Helpers.ParameterHelper.CreateParameter("OtherRelationshipText", SqlDbType.VarChar, ParameterDirection.Input, OtherRelationshipText))
				parameters.Add(Helpers.ParameterHelper.CreateParameter("GiftReasonText", SqlDbType.VarChar, ParameterDirection.Input, GiftReasonText))
				' TaxGiftID is InputOutput, so after an insert the procedure's new ID is read back
				' from it.
				parameters.Add(Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))


				'return our process result and map if neccessary
				Dim procResult As New DAL.Framework.ProcResult With {.ProcName = "usp_SaveTaxGift_FromPerson", .RootName = "TaxGift_FromPerson", .Parameters = parameters, .ProcType = DAL.Constants.Enums.ProcType.SAVE}

				'row security check
				If RENNONOR.IsRowSecurity Then
					' With row security on, a call without a WebUID is finalised and returned
					' before any database work is done.
					If Not WebUID.HasValue Then
						procResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
						Return procResult
					End If
				End If

				'this entire section requires form role security check to be enforced - fail save if not right, ie if we are any ofthe NOT roles
				If WebUID IsNot Nothing Then

					' Loads the user's record, which supplies the name used in results, the
					' per-user change log flag and the role ID.
					Dim cu = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)

					If Not cu.Success Then
						procResult.Finalise(compositeUserName, Nothing, cu.ExtendedErrorMessage, Nothing, Nothing, False)
						Return procResult
					Else

						compositeUserName = cu.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
						' The user's setting takes priority over the global HasChangeLog from here
						' on.
						hasLogChange = cu.Data.Rows(0).Field(Of Boolean)(Silos.DBUser_DALSecurity.Fields.HASCHANGELOG)

						' Role access is checked for the fixed ID 561 against the user's role. An
						' empty result means no permission, not an error.
						Dim userRoleSecurity = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, cu.Data.Rows(0).Field(Of Integer)(Silos.DBUser_DALSecurity.Fields.USERROLEID))

						If Not userRoleSecurity.Success Then
							procResult.Finalise(compositeUserName, Nothing, userRoleSecurity.ExtendedErrorMessage, Nothing, Nothing, False)
							Return procResult
						Else
							If GeneralHelpers.IsEmpty(userRoleSecurity.Data) Then
								procResult.Finalise(compositeUserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
								Return procResult
							Else
								' Row access is checked for ClientID and this user. As with the
								' role check, a failed call and an empty result each end the save
								' with their own message.
								Dim rowSecurity = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
								If Not rowSecurity.Success Then
									procResult.Finalise(compositeUserName, Nothing, rowSecurity.ExtendedErrorMessage, Nothing, Nothing, False)
									Return procResult
								Else
									If GeneralHelpers.IsEmpty(rowSecurity.Data) Then
										procResult.Finalise(compositeUserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
										Return procResult
									End If
								End If
							End If
						End If

					End If

				End If

				'only get pre-save data if we have change log activated
				' Get the current record so Change Log can compare any chages and store the appropriate history.
				If RENNONOR.ShowDALHourGlass IsNot Nothing Then RENNONOR.ShowDALHourGlass.Invoke()

				' The helper is created on every path, but Compare only runs when change logging
				' is on, so HasChanges stays unset otherwise.
				Dim changeLogHelper As New Helpers.ChangeLogHelper(isUpdate, False, False)
				Dim dr As DAL.Framework.CacheItem = Nothing
				Dim LKP_TaxReturnID As Integer? = Nothing
				Dim LKP_TSJTypeText As String = Nothing
				Dim oldTaxGiftID As Integer? = Nothing
				Dim oldTaxReturnID As Integer? = Nothing
				Dim oldTSJTypeID As Integer? = Nothing
				Dim oldCurrencyID As Integer? = Nothing
				Dim oldGiftAmt As Decimal? = Nothing
				Dim oldGiftDate As Date? = Nothing
				Dim oldGiftDesc As String = Nothing
				Dim oldGiftToFromText As String = Nothing
				Dim oldTaxRelationshipID As Integer? = Nothing
				Dim oldOtherRelationshipText As String = Nothing
				Dim oldGiftReasonText As String = Nothing
				' Reading the old row and resolving lookup names costs extra queries, so it is
				' done only when logging is wanted.
				If hasLogChange Then

					'if we are an update, we have to get the previous data for comparison and logging
					If isUpdate Then

						' Failing to read the current row aborts the save before anything is
						' written. An empty result leaves every old value as Nothing, so each
						' field then logs as newly set.
						dr = RENNONOR.DataLayer.TaxGift.Get(TaxGiftID, WebUID)
						If dr.Success = False Then
							procResult.Finalise(Nothing, Nothing, dr.ExtendedErrorMessage, Nothing, Nothing, False)
							Return procResult
						Else
							If GeneralHelpers.IsNotEmpty(dr.Data) Then
								oldTaxGiftID = dr.Data.Rows(0).Field(Of Integer?)(Silos.TaxGift.Fields.TAXGIFTID)
								oldTaxReturnID = dr.Data.Rows(0).Field(Of Integer?)(Silos.TaxGift.Fields.TAXRETURNID)
								oldTSJTypeID = dr.Data.Rows(0).Field(Of Integer?)(Silos.TaxGift.Fields.TSJTYPEID)
								oldCurrencyID = dr.Data.Rows(0).Field(Of Integer?)(Silos.TaxGift.Fields.CURRENCYID)
								oldGiftAmt = dr.Data.Rows(0).Field(Of Decimal?)(Silos.TaxGift.Fields.GIFTAMT)
								oldGiftDate = dr.Data.Rows(0).Field(Of Date?)(Silos.TaxGift.Fields.GIFTDATE)
								oldGiftDesc = dr.Data.Rows(0).Field(Of String)(Silos.TaxGift.Fields.GIFTDESC)
								oldGiftToFromText = dr.Data.Rows(0).Field(Of String)(Silos.TaxGift.Fields.GIFTTOFROMTEXT)
								oldTaxRelationshipID = dr.Data.Rows(0).Field(Of Integer?)(Silos.TaxGift.Fields.TAXRELATIONSHIPID)
								oldOtherRelationshipText = dr.Data.Rows(0).Field(Of String)(Silos.TaxGift.Fields.OTHERRELATIONSHIPTEXT)
								oldGiftReasonText = dr.Data.Rows(0).Field(Of String)(Silos.TaxGift.Fields.GIFTREASONTEXT)
							End If
						End If
					End If

					' For an insert, every old value is Nothing, so each non-empty new value
					' counts as a change.
					changeLogHelper.Compare(Of Integer?)("TaxGiftID", TaxGiftID, oldTaxGiftID, Nothing, Nothing, False)
					changeLogHelper.Compare(Of Integer?)("TaxReturnID", TaxReturnID, oldTaxReturnID, Nothing, Nothing, False)
					' Each ID-based field is also passed as display text. The name is fetched only
					' for a non-Nothing ID, and SafeRows with ?. gives Nothing when the lookup
					' returns no row instead of throwing.
					changeLogHelper.Compare(Of Integer?)("Gift Relates To", TSJTypeID, oldTSJTypeID, If(TSJTypeID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TSJType.Get(TSJTypeID, False, WebUID).Data, 0)?.Field(Of String)(Silos.TSJType.Fields.TSJTYPENAME)), If(oldTSJTypeID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TSJType.Get(oldTSJTypeID, False, WebUID).Data, 0)?.Field(Of String)(Silos.TSJType.Fields.TSJTYPENAME)), False)
					changeLogHelper.Compare(Of Integer?)("Currency", CurrencyID, oldCurrencyID, If(CurrencyID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Currency.Get(CurrencyID, False, False, WebUID).Data, 0)?.Field(Of String)(Silos.Currency.Fields.CURRENCYCODE)), If(oldCurrencyID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Currency.Get(oldCurrencyID, False, False, WebUID).Data, 0)?.Field(Of String)(Silos.Currency.Fields.CURRENCYCODE)), False)
					changeLogHelper.Compare(Of Decimal?)("Gift Amt", GiftAmt, oldGiftAmt, Nothing, Nothing, False)
					changeLogHelper.Compare(Of Date?)("Gift Date", GiftDate, oldGiftDate, Nothing, Nothing, True)
					changeLogHelper.Compare(Of String)("Gift Description", GiftDesc, oldGiftDesc, Nothing, Nothing, False)
					changeLogHelper.Compare(Of String)("From", GiftToFromText, oldGiftToFromText, Nothing, Nothing, False)
					changeLogHelper.Compare(Of Integer?)("Relationship Type", TaxRelationshipID, oldTaxRelationshipID, If(TaxRelationshipID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxRelationship.Get(TaxRelationshipID, False, WebUID).Data, 0)?.Field(Of String)(Silos.TaxRelationship.Fields.TAXRELATIONSHIPNAME)), If(oldTaxRelationshipID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxRelationship.Get(oldTaxRelationshipID, False, WebUID).Data, 0)?.Field(Of String)(Silos.TaxRelationship.Fields.TAXRELATIONSHIPNAME)), False)
					changeLogHelper.Compare(Of String)("Other Relationship", OtherRelationshipText, oldOtherRelationshipText, Nothing, Nothing, False)
					changeLogHelper.Compare(Of String)("Reason for Gift", GiftReasonText, oldGiftReasonText, Nothing, Nothing, False)

				End If

				'create a new db connection
				Dim conn As New Framework.Connection

				' Start ticks are passed to every Finalise from here on. Earlier early returns
				' pass Nothing.
				Dim timer As Long = Date.Now.Ticks

				' Connection and execution errors are caught here and finalised into procResult,
				' so Save reports failures through its result instead of throwing.
				Try
					'open connection
					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

					'create command object
					Dim cmd As New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxGift_FromPerson), .CommandText = procResult.ProcName}

					'add parameters to command
					cmd.Parameters.AddRange(parameters.ToArray)

					'execute and drop non query as we have no return data
					cmd.ExecuteNonQuery()

					'extract output values
					If cmd.Parameters("@TaxGiftID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TaxGiftID")
					' A DBNull ID is turned into an exception above, so ReturnValue is set only
					' when the procedure produced an ID.
					procResult.ReturnValue = DirectCast(cmd.Parameters("@TaxGiftID").Value, Integer?)

					'update the dbwebcacheexpiry table only if we are not WEB based
					If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxGift_FromPerson)

					'finalise and return proc result
					procResult.Finalise(compositeUserName, timer, Nothing, Nothing, Nothing, False)

				Catch sqlex As SqlException

					' SQL errors go into a separate Finalise slot from other exceptions, so
					' callers can tell them apart.
					procResult.Finalise(compositeUserName, timer, Nothing, Nothing, sqlex, False)

				Catch ex As Exception

					procResult.Finalise(compositeUserName, timer, Nothing, ex, Nothing, False)

				Finally

					' Cached data is dropped even when the save failed, because the database may
					' already have changed.
					CacheExpiry.ExpireSaveRelatedCache()

					' Log only what was written. The new row is read back after the save so the
					' entry carries its display name and its parent return.
					If hasLogChange AndAlso procResult.Success AndAlso changeLogHelper.HasChanges Then
						Dim newRecord = RENNONOR.DataLayer.TaxGift.Get(procResult.ReturnValue, WebUID)
						LKP_TaxReturnID = GeneralHelpers.SafeRows(newRecord.Data, 0)?.Field(Of Integer?)(Silos.TaxGift.Fields.TAXRETURNID)
						' The parent tax return's full name is only looked up when the new row has
						' a TaxReturnID. Otherwise it is logged as Nothing.
						If LKP_TaxReturnID IsNot Nothing Then LKP_TSJTypeText = GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxReturn_Simple.Get(LKP_TaxReturnID, WebUID).Data, 0)?.Field(Of String)(Silos.TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
						' The last two nullable arguments of the log entry are the parent return
						' ID and its name, and the key marks the entry as TaxGift_FromPerson.
						RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(isUpdate, 2, 1), changeLogHelper.ChangeText, procResult.ReturnValue, GeneralHelpers.SafeRows(newRecord.Data, 0)?.Field(Of String)(Silos.TaxGift.Fields.GIFTFULLNAME), LKP_TaxReturnID, LKP_TSJTypeText, Constants.Enums.DBChangeLogKey.TaxGift_FromPerson, WebUID, Nothing, Nothing)
					End If

					'make sure we close the connec
					conn?.CloseConn()
					conn.Dispose()
				End Try

				' Reached on success and on caught failures alike, so callers must check
				' procResult.Success.
				Return procResult

			Finally
				' Runs on every exit from Save, including the early security returns, so a waiting
				' indicator is always hidden.
				If RENNONOR.HideDALHourGlass IsNot Nothing Then RENNONOR.HideDALHourGlass.Invoke()
			End Try

		End Function


#End Region

	End Class

End Namespace
