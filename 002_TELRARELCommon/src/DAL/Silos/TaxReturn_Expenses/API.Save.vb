' Saves the tax return expense answers through a stored procedure and returns a ProcResult that
' describes the outcome. If a WebUID is supplied, it must first pass the user, role and row
' security lookups, and any of these can end the call with a failed result. When change logging
' applies, the current values are read first so ChangeLogHelper can compare them with the new
' ones. After a successful write, the change text is saved against the tax return ID that the
' procedure returns. Database errors are recorded in the result, not thrown, and related caches
' are expired once the write has been attempted.
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data

Namespace DAL.Silos.TaxReturn_Expenses
Partial Public Class API

	''' <summary>
	''' <para>
	''' SAVE function using ByVal for all parameters
	''' </para>
	''' </summary>
	''' <returns>Framework.ProcResult</returns>
	Public Function Save(TaxReturnID As Integer?,
		NonUSExpenseYNAnswerID As Integer?,
		USExpenseYNAnswerID As Integer?,
		WebUID As Integer?,
		Optional ClientID As Integer? = Nothing
	) As Framework.ProcResult

		' Create the SQL Params
		Dim Params As List(Of SqlClient.SqlParameter) = New List(Of SqlClient.SqlParameter)
		Dim CompositeUserName As String = Nothing
		' IsNew is true whenever a TaxReturnID is supplied. It decides whether old values are
		' loaded for comparison and which change type, 2 or 1, is logged.
		Dim IsNew As Boolean = TaxReturnID.HasValue
		' This is the global default. A successful user lookup replaces it with that user's own
		' HASCHANGELOG flag.
		Dim HasChangeLog As Boolean = TELRAREL.Common.Helpers.RENNONOR.HasChangeLog

		' Set this to flag connectivity to the database
		TELRAREL.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

		' The Finally of this outer Try hides the hourglass on every return path, including the
		' early security exits that happen before the hourglass is shown.
		Try

			' Add the params
			Params.Add(Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
			Params.Add(Helpers.ParameterHelper.CreateParameter("NonUSExpenseYNAnswerID", SqlDbType.Int, ParameterDirection.Input, NonUSExpenseYNAnswerID))
			Params.Add(Helpers.ParameterHelper.CreateParameter("USExpenseYNAnswerID", SqlDbType.Int, ParameterDirection.Input, USExpenseYNAnswerID))
			Params.Add(Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

			' The result is built before the security checks, so every early exit still returns a
			' ProcResult that carries the procedure name and parameters.
			Dim ReturnValue As New Framework.ProcResult With {
					.ProcName = "usp_SaveTaxReturn_Expenses",
					.RootName = "TaxReturn_Expenses",
					.Parameters = Params,
					.ProcType = Constants.Enums.ProcType.SAVE
				}

			' With row security on, a call without a WebUID is finalised at once and never touches
			' the database.
			If TELRAREL.Common.Helpers.RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
				ReturnValue.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
				Return ReturnValue
			End If

			' The checks run in order: user lookup, then role access, then row access for
			' ClientID. A failure or an empty result at any step stops the save with a message.
			If WebUID.HasValue Then
				Dim Result As Framework.CacheItem = TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
				If Not Result.Success Then
					ReturnValue.Finalise(CompositeUserName, Nothing, Result.ExtendedErrorMessage, Nothing, Nothing, False)
					Return ReturnValue
				End If
				CompositeUserName = Result.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
				HasChangeLog = Result.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)
				' The role check uses the USERROLEID taken from the user's security row.
				Result = TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, Result.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
				If Not Result.Success Then
					ReturnValue.Finalise(CompositeUserName, Nothing, Result.ExtendedErrorMessage, Nothing, Nothing, False)
					Return ReturnValue
				ElseIf GeneralHelpers.IsEmpty(Result.Data) Then
					ReturnValue.Finalise(CompositeUserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
					Return ReturnValue
				Else
					Result = TELRAREL.Common.Helpers.RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
					If Not Result.Success Then
						ReturnValue.Finalise(CompositeUserName, Nothing, Result.ExtendedErrorMessage, Nothing, Nothing, False)
						Return ReturnValue
					ElseIf GeneralHelpers.IsEmpty(Result.Data) Then
						ReturnValue.Finalise(CompositeUserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
						Return ReturnValue
					End If
				End If
			End If

			' Show hour glass
			TELRAREL.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

			' DO CHANGELOG STUFF
			Dim ChangeLogHelper As Helpers.ChangeLogHelper = New Helpers.ChangeLogHelper(IsNew, False, False)
			Dim OldResult As CacheItem = Nothing
			Dim OldClientID As Integer? = Nothing
			Dim OldDescription As String = Nothing
			Dim OldTaxReturnID As Integer? = Nothing
			Dim OldNonUSExpenseYNAnswerID As Integer? = Nothing
			Dim OldUSExpenseYNAnswerID As Integer? = Nothing
			' The old values stay Nothing unless a change log is wanted and IsNew is true. In that
			' case Compare receives Nothing as each old value.
			If HasChangeLog Then
				If IsNew Then
					' The current row is re-read with the same WebUID. If that read fails, the
					' save is abandoned before any write.
					OldResult = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Expenses.Get(TaxReturnID, WebUID)
					If Not OldResult.Success Then
						ReturnValue.Finalise(Nothing, Nothing, OldResult.ExtendedErrorMessage, Nothing, Nothing, False)
						Return ReturnValue
					End If
					' An empty result leaves every old value as Nothing.
					If GeneralHelpers.IsNotEmpty(OldResult.Data) Then
						OldTaxReturnID = OldResult.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
						OldNonUSExpenseYNAnswerID = OldResult.Data.Rows(0).Field(Of Integer?)(Fields.NONUSEXPENSEYNANSWERID)
						OldUSExpenseYNAnswerID = OldResult.Data.Rows(0).Field(Of Integer?)(Fields.USEXPENSEYNANSWERID)
					End If
				End If

					ChangeLogHelper.Compare(Of Integer?)("TaxReturnID", TaxReturnID, OldTaxReturnID, Nothing, Nothing, False)
					' Both answer IDs are looked up so their display names can go into the change
					' text. The null-conditional access gives Nothing when SafeRows returns no
					' row.
					ChangeLogHelper.Compare(Of Integer?)("Non-US Expenses?", NonUSExpenseYNAnswerID, OldNonUSExpenseYNAnswerID, If(NonUSExpenseYNAnswerID.HasValue, GeneralHelpers.SafeRows(TELRAREL.Common.Helpers.RENNONOR.DataLayer.YNAnswer.Get(False, NonUSExpenseYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), If(OldNonUSExpenseYNAnswerID.HasValue, GeneralHelpers.SafeRows(TELRAREL.Common.Helpers.RENNONOR.DataLayer.YNAnswer.Get(False, OldNonUSExpenseYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
					ChangeLogHelper.Compare(Of Integer?)("US Expenses?", USExpenseYNAnswerID, OldUSExpenseYNAnswerID, If(USExpenseYNAnswerID.HasValue, GeneralHelpers.SafeRows(TELRAREL.Common.Helpers.RENNONOR.DataLayer.YNAnswer.Get(False, USExpenseYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), If(OldUSExpenseYNAnswerID.HasValue, GeneralHelpers.SafeRows(TELRAREL.Common.Helpers.RENNONOR.DataLayer.YNAnswer.Get(False, OldUSExpenseYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing), False)
			End If

			' Create SQL connection and the command
			Dim Connection As Framework.Connection = New Framework.Connection
			Dim Command As SqlClient.SqlCommand

			' This acts as the Audit Date Time for the save operation
			Dim SpanStart As Long = DateTime.Now.Ticks

			' Errors in this block are caught and passed to Finalise. A SqlException goes in the
			' fifth argument and any other exception in the fourth.
			Try

				' Set up DB connection
				If Not Connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(Connection.ConnectionError)

				' Set up DB command to call stored procedure without retrieving rows
				Command = New SqlClient.SqlCommand() With {.Connection = Connection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxReturn_Expenses), .CommandText = ReturnValue.ProcName}
				' TaxReturnID is added as InputOutput, so the procedure can write back the ID that
				' is read below.
				Command.Parameters.AddRange(Params.ToArray)

				' Execute the command to call the procedure
				Command.ExecuteNonQuery()

				' A missing ID is raised as an exception so that the general catch records it and
				' the result is finalised.
				If Command.Parameters("@TaxReturnID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TaxReturnID")

				ReturnValue.ReturnValue = DirectCast(Command.Parameters("@TaxReturnID").Value, Integer?)

				' Added cache expiration logic for web
				If Not TELRAREL.Common.Helpers.RENNONOR.IsWeb Then
					' Only hosts that are not web hosts record this save through DBWebCacheExpiry.
					TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxReturn_Expenses)
				End If

				' SpanStart was taken before the connection opened, so the audited span covers
				' connecting as well as executing.
				ReturnValue.Finalise(CompositeUserName, SpanStart, Nothing, Nothing, Nothing, False)

			Catch ex As SqlClient.SqlException

				ReturnValue.Finalise(CompositeUserName, SpanStart, Nothing, Nothing, ex, False)

			Catch ex As Exception

				ReturnValue.Finalise(CompositeUserName, SpanStart, Nothing, ex, Nothing, False)

			Finally

				' Expire Cache on save
				CacheExpiry.ExpireSaveRelatedCache()

				' This runs after the cache expiry. The log is written only when the save
				' succeeded and the comparison found changes. The saved row is re-read by its
				' returned ID to get TAXRETURNFULLNAME as the description.
				If HasChangeLog AndAlso ReturnValue.Success AndAlso ChangeLogHelper.HasChanges Then
					Dim NewResult As CacheItem = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Expenses.Get(ReturnValue.ReturnValue, WebUID)
					' The change type is 2 when IsNew is true and 1 otherwise.
					TELRAREL.Common.Helpers.RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(IsNew, 2, 1), ChangeLogHelper.ChangeText, ReturnValue.ReturnValue, GeneralHelpers.SafeRows(NewResult.Data, 0)?.Field(Of String)(Fields.TAXRETURNFULLNAME), OldClientID, OldDescription, Constants.Enums.DBChangeLogKey.TaxReturn_Expenses, WebUID, Nothing, Nothing)
				End If
				If Connection IsNot Nothing Then
					Connection.CloseConn()
				End If
				Connection.Dispose()
			End Try

			' The outer Finally runs after this return and hides the hourglass.
			Return ReturnValue

		Finally
			TELRAREL.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
		End Try

	End Function


End Class
End Namespace
