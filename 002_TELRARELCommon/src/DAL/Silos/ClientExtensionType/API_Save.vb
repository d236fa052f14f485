' Saves and deletes client extension type records through stored procedures, returning a
' ProcResult that carries the outcome instead of throwing database errors. Each method builds its
' parameters, shows the DAL hourglass, opens a connection with the credentials held by the API,
' runs the procedure and records success or failure through Finalise. The related cache expiry
' always runs in the inner Finally before the connection closes, and the hourglass is hidden in
' the outer Finally.
Imports TELRAREL.Common.DAL.Framework
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.ClientExtensionType
Partial Public Class API

	Public Function Save(
			ClientExtensionTypeID As Int32?,
			ExtensionDate As Date?,
			ExtensionStatusID As Int32?,
			ExtensionTypeID As Int32?,
			TaxYear As Int32?,
			ClientID As Int32?
		) As ProcResult
		Dim result As ProcResult
		Dim sqlParameters As New List(Of SqlParameter), User As String = Nothing

		Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

		' This outer Try has no Catch, so an exception while building parameters or the ProcResult
		' goes to the caller with only the hourglass hidden.
		Try
			' InputOutput lets the procedure write back the record's ID, which is read after
			' execution as the return value.
			sqlParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientExtensionTypeID", SqlDbType.Int, ParameterDirection.InputOutput, ClientExtensionTypeID))
			sqlParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ExtensionDate", SqlDbType.Date, ParameterDirection.Input, ExtensionDate))
			sqlParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ExtensionStatusID", SqlDbType.Int, ParameterDirection.Input, ExtensionStatusID))
			sqlParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ExtensionTypeID", SqlDbType.Int, ParameterDirection.Input, ExtensionTypeID))
			sqlParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("TaxYear", SqlDbType.Int, ParameterDirection.Input, TaxYear))
			sqlParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))

			result = New ProcResult With {.ProcName = "usp_SaveClientExtensionType", .RootName = "ClientExtensionType", .Parameters = sqlParameters, .ProcType = Constants.Enums.ProcType.SAVE}

			Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

			Dim cn As New Connection
			Dim cmd As SqlCommand, startTicks As Long = DateTime.Now.Ticks

			Try
				If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(cn.ConnectionError)

				' Save uses its own TableID entry for the timeout, separate from the one Get uses
				' for reads.
				cmd = New SqlCommand With {.Connection = cn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.TableID.ClientExtensionType_Save), .CommandText = result.ProcName}
				cmd.Parameters.AddRange(sqlParameters.ToArray)

				cmd.ExecuteNonQuery()

				' The lookup uses the '@'-prefixed name; a DBNull output is turned into an
				' exception so the general Catch records the save as failed, and a missing
				' parameter name would also end up there.
				If cmd.Parameters("@ClientExtensionTypeID").Value Is DBNull.Value Then
					Throw New Exception("No value was returned for ClientExtensionTypeID")
				Else
					result.ReturnValue = cmd.Parameters("@ClientExtensionTypeID").Value
				End If

				result.Finalise(User, startTicks)

			Catch ex As SqlException
				result.Finalise(User, startTicks, sqlEx:=ex)
			Catch ex As Exception
				result.Finalise(User, startTicks, ex:=ex)
			Finally
				' Expires related cache after every save attempt, successful or not, and before
				' the connection is closed.
				CacheExpiry.ExpireSaveRelatedCache()

				If cn IsNot Nothing Then cn.CloseConn()
				cn.Dispose()
			End Try

			' Errors inside the inner Try are not rethrown, so callers must check the returned
			' result.
			Return result
		Finally
			Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
		End Try
	End Function

	Public Function Delete(
			ClientExtensionTypeID As Int32?,
			Optional ClientID As Int32? = Nothing
		) As ProcResult
		Dim result As ProcResult
		Dim sqlParameters As New List(Of SqlParameter), User As String = Nothing

		Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

		Try
			' Only this ID is sent to the procedure.
			sqlParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientExtensionTypeID", SqlDbType.Int, ParameterDirection.Input, ClientExtensionTypeID))

			result = New ProcResult With {.ProcName = "usp_DeleteClientExtensionType", .RootName = "ClientExtensionType", .Parameters = sqlParameters, .ProcType = Constants.Enums.ProcType.DELETE}

			Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

			Dim cn As New Connection
			Dim cmd As SqlCommand, startTicks As Long = DateTime.Now.Ticks

			Try
				If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(cn.ConnectionError)

				' Delete takes its timeout from its own TableID entry.
				cmd = New SqlCommand With {.Connection = cn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.TableID.ClientExtensionType_Delete), .CommandText = result.ProcName}
				cmd.Parameters.AddRange(sqlParameters.ToArray)

				' No output is read; the delete counts as successful if the procedure raises no
				' error.
				cmd.ExecuteNonQuery()

				result.Finalise(User, startTicks)

			Catch ex As SqlException
				result.Finalise(User, startTicks, sqlEx:=ex)
			Catch ex As Exception
				result.Finalise(User, startTicks, ex:=ex)
			Finally
				' Delete-related cache expiry runs on success and failure alike, before the
				' connection is closed.
				CacheExpiry.ExpireDeleteRelatedCache()

				If cn IsNot Nothing Then cn.CloseConn()
				cn.Dispose()
			End Try

			' As with Save, failures inside the inner Try come back in the result rather than as
			' exceptions.
			Return result
		Finally
			Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
		End Try
	End Function

End Class
End Namespace
