' Saves one US employment stock option row through the usp_SaveTaxEmploymentStockOption_US stored
' procedure, after checking permissions. Save runs in a fixed order: build parameters, check user,
' role and row security, snapshot the stored row for the change log, execute, then clear related
' caches and write the change log. State is shared through the global Common.Helpers.RENNONOR
' object, which supplies the security flags, the hourglass callbacks and the other data-layer
' silos. CacheExpiry.ExpireSaveRelatedCache empties every cache list that can hold this data, and
' Save calls it on success or failure.
#Region " Imports "

Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Constants.Enums

#End Region
#Disable Warning BC42353
#Disable Warning BC42105
#Disable Warning BC42107
Namespace DAL.Silos.TaxEmploymentStockOption_US
	Public Class API

#Region " Member Variables "

		''' <summary>
		''' Credentials used only when Save opens its own SQL connection.
		''' </summary>
		Private ReadOnly _appDbCredentials As AppDBCredentials

		''' <summary>
		''' Thread-safe list of cached results for this silo. CacheExists reads it, and other code
		''' can clear it when related data changes.
		''' </summary>
		Friend Property CacheItemList As BlockingCollection(Of Framework.CacheItem) = New BlockingCollection(Of Framework.CacheItem)

		Friend Property CacheName As String = "TaxEmploymentStockOption_US"

#End Region
#Region " Constructors "

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

#End Region
#Region " Methods "

		''' <summary>
		''' Returns True only when exactly one cached item has this ID. With no match, or with two
		''' items both holding ID 5, the result is False.
		''' </summary>
		Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
			Get
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

#Disable Warning BC42353
		Public Function Save(
			ByVal TaxEmploymentStockOptionID As Integer?,
			ByVal TaxReturnID As Integer?,
			ByVal EmployerName As String,
			ByVal CompensationTypeID As Integer?,
			ByVal OtherCompensationTypeName As String,
			ByVal GrantDate As Date?,
			ByVal ExerciseDate As Date?,
			ByVal GrantPrice As Decimal?,
			ByVal ExercisePrice As Decimal?,
			ByVal WebUID As Integer?,
			ByVal NoOfShares As Decimal?,
			ByVal VestDate As Date?,
			Optional ByVal ClientID As Integer? = Nothing) As ProcResult

			Dim mParams = New List(Of SqlParameter)
			Dim mCompositeUserName As String = Nothing
			' True whenever an ID was passed in. That means an existing row is being saved, so its
			' stored values are read below for the change log, and the log entry is typed Update
			' rather than Create.
			Dim mIsNewRecord = TaxEmploymentStockOptionID.HasValue

			' Global default. When a WebUID is given, the user's own HASCHANGELOG flag replaces
			' it.
			Dim mHasChangeLog = Common.Helpers.RENNONOR.HasChangeLog
			' Activity time is stamped on every call, including calls later refused by security.
			Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

			Try
				' The ID is InputOutput so the procedure can return the key of a newly inserted
				' row. It is read back after ExecuteNonQuery.
				mParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("TaxEmploymentStockOptionID", SqlDbType.Int, ParameterDirection.InputOutput, TaxEmploymentStockOptionID))
				mParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
				mParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("EmployerName", SqlDbType.VarChar, ParameterDirection.Input, EmployerName))
				mParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("CompensationTypeID", SqlDbType.Int, ParameterDirection.Input, CompensationTypeID))
				mParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("OtherCompensationTypeName", SqlDbType.VarChar, ParameterDirection.Input, OtherCompensationTypeName))
				mParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("GrantDate", SqlDbType.Date, ParameterDirection.Input, GrantDate))
				mParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("ExerciseDate", SqlDbType.Date, ParameterDirection.Input, ExerciseDate))
				mParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("GrantPrice", SqlDbType.Decimal, ParameterDirection.Input, GrantPrice))
				mParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("ExercisePrice", SqlDbType.Decimal, ParameterDirection.Input, ExercisePrice))
				mParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))
				mParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("NoOfShares", SqlDbType.Decimal, ParameterDirection.Input, NoOfShares))
				mParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("VestDate", SqlDbType.Date, ParameterDirection.Input, VestDate))

				Dim mResult As New ProcResult With {
						  .ProcName = "usp_SaveTaxEmploymentStockOption_US",
						  .RootName = "TaxEmploymentStockOption_US",
						  .Parameters = mParams,
						  .ProcType = ProcType.SAVE
					  }

				' With row security on, a call without a WebUID cannot be checked, so it returns
				' at once without touching the database.
				If Common.Helpers.RENNONOR.IsRowSecurity AndAlso (Not WebUID.HasValue) Then
					mResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
					Return mResult
				End If

				' Three checks run in order: load the user, check the user's role, then check row
				' access for ClientID. Each one returns a failed result with a message or the
				' lookup's error as soon as it fails.
				If WebUID.HasValue Then
					Dim dbUser = Common.Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)

					If Not dbUser.Success Then
						mResult.Finalise(mCompositeUserName, Nothing, dbUser.ExtendedErrorMessage, Nothing, Nothing, False)
						Return mResult
					End If

					' Per-user name and change-log flag are taken from the first row of the user
					' lookup.
					mCompositeUserName = dbUser.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
					mHasChangeLog = dbUser.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

					' An empty result here, not a failed call, means the role lacks permission.
					dbUser = Common.Helpers.RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, dbUser.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))

					If Not dbUser.Success Then
						mResult.Finalise(mCompositeUserName, Nothing, dbUser.ExtendedErrorMessage, Nothing, Nothing, False)
						Return mResult
					End If

					If Common.Helpers.GeneralHelpers.IsEmpty(dbUser.Data) Then
						mResult.Finalise(mCompositeUserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
						Return mResult
					End If

					' ClientID is optional, so row access may be checked with Nothing as the
					' client.
					dbUser = Common.Helpers.RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)

					If Not dbUser.Success Then
						mResult.Finalise(mCompositeUserName, Nothing, dbUser.ExtendedErrorMessage, Nothing, Nothing, False)
						Return mResult
					End If

					If Common.Helpers.GeneralHelpers.IsEmpty(dbUser.Data) Then
						mResult.Finalise(mCompositeUserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
						Return mResult
					End If

				End If

				' The hourglass is shown only after security passes, but the outer Finally hides
				' it on every exit, including the early returns above.
				Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

				' mIsNewRecord is passed to the change helper so it knows whether stored values
				' exist to compare against.
				Dim changeHelper As New DAL.Helpers.ChangeLogHelper(mIsNewRecord, False, False)

				Dim dbTaxEmploymentStockOptionData As Framework.CacheItem = Nothing
				Dim saveTaxReturnID As Integer? = Nothing
				Dim saveTaxReturnFullName As String = Nothing
				Dim dbTaxEmploymentStockOptionTaxEmploymentStockOptionID As Integer? = Nothing
				Dim dbTaxEmploymentStockOptionTaxReturnID As Integer? = Nothing
				Dim dbTaxEmploymentStockOptionEmployerName As String = Nothing
				Dim dbTaxEmploymentStockOptionCompensationTypeID As Integer? = Nothing
				Dim dbTaxEmploymentStockOptionOtherCompensationTypeName As String = Nothing
				Dim dbTaxEmploymentStockOptionGrantDate As Date? = Nothing
				Dim dbTaxEmploymentStockOptionExerciseDate As Date? = Nothing
				Dim dbTaxEmploymentStockOptionGrantPrice As Decimal? = Nothing
				Dim dbTaxEmploymentStockOptionExercisePrice As Decimal? = Nothing
				Dim dbTaxEmploymentStockOptionNoOfShares As Decimal? = Nothing
				Dim dbTaxEmploymentStockOptionVestDate As Date? = Nothing

				' Stored values are read before the save, because afterwards the row already holds
				' the new values.
				If mHasChangeLog Then

					If mIsNewRecord Then
						' For a new insert (no ID) nothing is read, so every field is compared
						' against Nothing.
						dbTaxEmploymentStockOptionData = Common.Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption.Get(TaxEmploymentStockOptionID, WebUID)

						If Not dbTaxEmploymentStockOptionData.Success Then
							mResult.Finalise(Nothing, Nothing, dbTaxEmploymentStockOptionData.ExtendedErrorMessage, Nothing, Nothing, False)
							Return mResult
						End If

						If Common.Helpers.GeneralHelpers.IsNotEmpty(dbTaxEmploymentStockOptionData.Data) Then
							dbTaxEmploymentStockOptionTaxEmploymentStockOptionID = dbTaxEmploymentStockOptionData.Data.Rows(0).Field(Of Integer?)(Silos.TaxEmploymentStockOption.Fields.TAXEMPLOYMENTSTOCKOPTIONID)
							dbTaxEmploymentStockOptionTaxReturnID = dbTaxEmploymentStockOptionData.Data.Rows(0).Field(Of Integer?)(Silos.TaxEmploymentStockOption.Fields.TAXRETURNID)
							dbTaxEmploymentStockOptionEmployerName = dbTaxEmploymentStockOptionData.Data.Rows(0).Field(Of String)(Silos.TaxEmploymentStockOption.Fields.EMPLOYERNAME)
							dbTaxEmploymentStockOptionCompensationTypeID = dbTaxEmploymentStockOptionData.Data.Rows(0).Field(Of Integer?)(Silos.TaxEmploymentStockOption.Fields.COMPENSATIONTYPEID)
							dbTaxEmploymentStockOptionOtherCompensationTypeName = dbTaxEmploymentStockOptionData.Data.Rows(0).Field(Of String)(Silos.TaxEmploymentStockOption.Fields.OTHERCOMPENSATIONTYPENAME)
							dbTaxEmploymentStockOptionGrantDate = dbTaxEmploymentStockOptionData.Data.Rows(0).Field(Of Date?)(Silos.TaxEmploymentStockOption.Fields.GRANTDATE)
							dbTaxEmploymentStockOptionExerciseDate = dbTaxEmploymentStockOptionData.Data.Rows(0).Field(Of Date?)(Silos.TaxEmploymentStockOption.Fields.EXERCISEDATE)
							dbTaxEmploymentStockOptionGrantPrice = dbTaxEmploymentStockOptionData.Data.Rows(0).Field(Of Decimal?)(Silos.TaxEmploymentStockOption.Fields.GRANTPRICE)
							dbTaxEmploymentStockOptionExercisePrice = dbTaxEmploymentStockOptionData.Data.Rows(0).Field(Of Decimal?)(Silos.TaxEmploymentStockOption.Fields.EXERCISEPRICE)
							dbTaxEmploymentStockOptionNoOfShares = dbTaxEmploymentStockOptionData.Data.Rows(0).Field(Of Decimal?)(Silos.TaxEmploymentStockOption.Fields.NOOFSHARES)
							dbTaxEmploymentStockOptionVestDate = dbTaxEmploymentStockOptionData.Data.Rows(0).Field(Of Date?)(Silos.TaxEmploymentStockOption.Fields.VESTDATE)

						End If

					End If

					changeHelper.Compare(Of Integer?)("TaxEmploymentStockOptionID", TaxEmploymentStockOptionID, dbTaxEmploymentStockOptionTaxEmploymentStockOptionID, Nothing, Nothing, False)
					changeHelper.Compare(Of Integer?)("TaxReturnID", TaxReturnID, dbTaxEmploymentStockOptionTaxReturnID, Nothing, Nothing, False)
					changeHelper.Compare(Of String)("Employer", EmployerName, dbTaxEmploymentStockOptionEmployerName, Nothing, Nothing, False)
					' Besides the raw IDs, readable compensation type names are looked up for both
					' the new and the stored IDs. Each lookup is skipped when its ID is Nothing,
					' and SafeRows with ?. gives Nothing when no row comes back.
					changeHelper.Compare(Of Integer?)("Compensation Type", CompensationTypeID, dbTaxEmploymentStockOptionCompensationTypeID, If(CompensationTypeID.HasValue, Common.Helpers.GeneralHelpers.SafeRows(Common.Helpers.RENNONOR.DataLayer.CompensationType.Get(CompensationTypeID, WebUID).Data, 0)?.Field(Of String)(CompensationType.Fields.COMPENSATIONTYPENAME), Nothing), If(dbTaxEmploymentStockOptionCompensationTypeID.HasValue, Common.Helpers.GeneralHelpers.SafeRows(Common.Helpers.RENNONOR.DataLayer.CompensationType.Get(dbTaxEmploymentStockOptionCompensationTypeID, WebUID).Data, 0)?.Field(Of String)(CompensationType.Fields.COMPENSATIONTYPENAME), Nothing), False)
					changeHelper.Compare(Of String)("Other Description", OtherCompensationTypeName, dbTaxEmploymentStockOptionOtherCompensationTypeName, Nothing, Nothing, False)
					' The date comparisons pass True as the last argument where the other fields
					' pass False, so dates are handled differently by the change helper.
					changeHelper.Compare(Of Date?)("Grant Date", GrantDate, dbTaxEmploymentStockOptionGrantDate, Nothing, Nothing, True)
					changeHelper.Compare(Of Date?)("Exercise Date", ExerciseDate, dbTaxEmploymentStockOptionExerciseDate, Nothing, Nothing, True)
					changeHelper.Compare(Of Decimal?)("Grant Price", GrantPrice, dbTaxEmploymentStockOptionGrantPrice, Nothing, Nothing, False)
					changeHelper.Compare(Of Decimal?)("Exercise Price", ExercisePrice, dbTaxEmploymentStockOptionExercisePrice, Nothing, Nothing, False)
					changeHelper.Compare(Of Decimal?)("No of Shares", NoOfShares, dbTaxEmploymentStockOptionNoOfShares, Nothing, Nothing, False)
					changeHelper.Compare(Of Date?)("Vest Date", VestDate, dbTaxEmploymentStockOptionVestDate, Nothing, Nothing, True)

				End If

				Dim connection As New Framework.Connection

				' Ticks are taken before execution and passed to every Finalise below, so success
				' and failure results carry the same time.
				Dim timestamp As Long = Date.Now.Ticks

				Try

					' A failed open is thrown as a generic Exception, which the second Catch
					' records in the result.
					If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(connection.ConnectionError)
					End If

					' Timeout is looked up per procedure rather than fixed.
					Dim cmd = New SqlCommand With {
								.Connection = connection.Conn,
								.CommandType = CommandType.StoredProcedure,
								.CommandTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxEmploymentStockOption_US),
								.CommandText = mResult.ProcName
							}

					cmd.Parameters.AddRange(mParams.ToArray)

					cmd.ExecuteNonQuery()

					' A DBNull ID means the procedure returned no key. It is raised as an
					' exception so the result is marked failed and no change log is written.
					If cmd.Parameters("@TaxEmploymentStockOptionID").Value Is DBNull.Value Then
						Throw New Exception("No value was returned for TaxEmploymentStockOptionID")
					Else
						mResult.ReturnValue = cmd.Parameters("@TaxEmploymentStockOptionID").Value
					End If

					' Outside the web host, the save is recorded in the web cache expiry table for
					' this procedure.
					If Not Common.Helpers.RENNONOR.IsWeb Then
						Common.Helpers.RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxEmploymentStockOption_US)
					End If

					mResult.Finalise(mCompositeUserName, timestamp, Nothing, Nothing, Nothing, False)

				Catch ex As SqlException

					' SQL errors and other errors go into different Finalise arguments, so callers
					' can tell them apart.
					mResult.Finalise(mCompositeUserName, timestamp, Nothing, Nothing, ex, False)

				Catch ex As Exception

					mResult.Finalise(mCompositeUserName, timestamp, Nothing, ex, Nothing, False)

				Finally
					' Caches are cleared even when the save failed, so later reads fetch fresh
					' data from the database.
					CacheExpiry.ExpireSaveRelatedCache()

					' The change log is written only after a successful save that actually changed
					' something. It reloads the saved row to get its display name and tax return
					' name.
					If mHasChangeLog AndAlso mResult.Success AndAlso changeHelper.HasChanges Then

						Dim saveResultCacheItem = Common.Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption.Get(mResult.ReturnValue, WebUID)

						saveTaxReturnID = Common.Helpers.GeneralHelpers.SafeRows(saveResultCacheItem.Data, 0)?.Field(Of Integer?)(Silos.TaxEmploymentStockOption.Fields.TAXRETURNID)

						If saveTaxReturnID.HasValue Then
							saveTaxReturnFullName = Common.Helpers.GeneralHelpers.SafeRows(Common.Helpers.RENNONOR.DataLayer.TaxReturn_Simple.Get(saveTaxReturnID, WebUID).Data, 0)?.Field(Of String)(Silos.TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
						End If

						' Example: saving with ID 42 sets mIsNewRecord True, so the entry is
						' logged as Update. Saving with no ID is logged as Create, against the ID
						' the procedure returned.
						Common.Helpers.RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(mIsNewRecord, ChangeType.Update, ChangeType.Create), changeHelper.ChangeText, mResult.ReturnValue, Common.Helpers.GeneralHelpers.SafeRows(saveResultCacheItem.Data, 0)?.Field(Of String)(Silos.TaxEmploymentStockOption.Fields.TAXEMPLOYMENTSTOCKOPTIONFULLNAME), saveTaxReturnID, saveTaxReturnFullName, Constants.Enums.DBChangeLogKey.TaxEmploymentStockOption_US, WebUID, Nothing, Nothing)
					End If

					If connection IsNot Nothing Then
						connection.CloseConn()
					End If

					' The connection is closed and disposed whatever happened in the Try.
					connection.Dispose()

				End Try

				' Every failure path above still reaches here with a Finalised result, so Save
				' reports errors through ProcResult instead of throwing them.
				Return mResult

			Finally
				' Runs on every exit from Save, including the early security returns.
				Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
			End Try


		End Function

#Enable Warning BC42353


#End Region
	End Class

	''' <summary>
	''' Holds the list of caches that depend on stock option data.
	''' </summary>
	Public Class CacheExpiry

#Region " Methods "

		''' <summary>
		''' Clears the cache lists for the stock option silos, both US and non-US, and for the tax
		''' return question, screen and income views built from them. A new view over this data
		''' needs its list added here, or it will keep serving stale rows after a save.
		''' </summary>
		Public Shared Sub ExpireSaveRelatedCache()

			Common.Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption.CacheItemList.Clear()
			Common.Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption_NonUSList.CacheItemList.Clear()
			Common.Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption_NonUSSimpleList.CacheItemList.Clear()
			Common.Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption_USList.CacheItemList.Clear()
			Common.Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption_USSimpleList.CacheItemList.Clear()
			Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmploymentStockOption.CacheItemList.Clear()
			Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
			Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
			Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
			Common.Helpers.RENNONOR.DataLayer.TaxReturn_USEmploymentIncome.CacheItemList.Clear()
			Common.Helpers.RENNONOR.DataLayer.TaxReturn_USEmploymentStockOption.CacheItemList.Clear()
			Common.Helpers.RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
			Common.Helpers.RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()

		End Sub


#End Region

	End Class

End Namespace
#Enable Warning BC42105
#Enable Warning BC42107
