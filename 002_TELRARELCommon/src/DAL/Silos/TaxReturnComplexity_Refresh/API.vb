' Runs the usp_ProcessTaxReturnComplexity_Refresh stored procedure after permission checks and
' reports the outcome in a ProcResult. Execute builds the parameters and result first; when a
' WebUID is given it checks the user, role access and row access, returning a failed result at the
' first refusal. It then runs the procedure while Proc_InfoMessage gathers server messages into
' _infoMessage. Process-related cache is expired and the connection closed whether the procedure
' succeeds or fails.
Imports System.Collections.Concurrent
Imports System.Text
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Silos.TaxReturnComplexity_Refresh
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturnComplexity_Refresh
	Public Class API

		Private ReadOnly _appDbCredentials As AppDBCredentials
		Private _infoMessage As StringBuilder

		' Cache
		Friend Property CacheItemList As New BlockingCollection(Of Framework.CacheItem)
		Friend Property CacheName As String = "TaxReturnComplexity_Refresh" ' leave off the .vb extension
		''' <summary>
		''' True only when exactly one cached item has this ID; no match or duplicates both give
		''' False.
		''' </summary>
		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				Return (From item In CacheItemList Where item.CacheItemID = id).Count() = 1
			End Get
		End Property

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		Public Function Execute(Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing, Optional ClientID As Integer? = Nothing) As ProcResult
			Dim parameters As New List(Of Microsoft.Data.SqlClient.SqlParameter)
			Dim procStatus As ProcResult
			Dim composite_username As String = Nothing

			' Set before any check, so refused calls still count as activity.
			RENNONOR.LastActivityDateTime = Date.Now

			Try
				parameters.Add(ParameterHelper.CreateParameter("TaxReturnID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, TaxReturnID))
				parameters.Add(ParameterHelper.CreateParameter("WebUID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, WebUID))
				procStatus = New ProcResult With {.ProcName = "usp_ProcessTaxReturnComplexity_Refresh", .RootName = "TaxReturnComplexity_Refresh", .Parameters = parameters, .ProcType = Enums.ProcType.PROCESS}

				' null WebUID means DAL was called directly bypassing UL
				If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
					' With row security on, a call without WebUID cannot be checked, so it ends
					' here before any database work.
					procStatus.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
					Return procStatus
				End If

				' Reads as (WebUID Is Nothing) = False; with row security off and no WebUID, every
				' permission check is skipped.
				If WebUID Is Nothing = False Then
					Dim securityItem As Framework.CacheItem

					securityItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
					If securityItem.Success = False Then
						procStatus.Finalise(composite_username, Nothing, securityItem.ExtendedErrorMessage, Nothing, Nothing, False)
						Return procStatus
					End If
					' The first row's user name goes into every later result, including refusals.
					composite_username = securityItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)

					' Uses the role ID from the same first user row; empty data from this lookup
					' means the role lacks access.
					securityItem = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, securityItem.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
					If securityItem.Success = False Then
						procStatus.Finalise(composite_username, Nothing, securityItem.ExtendedErrorMessage, Nothing, Nothing, False)
						Return procStatus
					End If

					If GeneralHelpers.IsEmpty(securityItem.Data) Then
						procStatus.Finalise(composite_username, Nothing, $"The current user does not have role security permission to edit this data", Nothing, Nothing, False)
						Return procStatus
					End If

					' Checks ClientID against the user; empty data means no row access.
					securityItem = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
					If securityItem.Success = False Then
						procStatus.Finalise(composite_username, Nothing, securityItem.ExtendedErrorMessage, Nothing, Nothing, False)
						Return procStatus
					End If

					If GeneralHelpers.IsEmpty(securityItem.Data) Then
						procStatus.Finalise(composite_username, Nothing, $"The current user does not have row security permission to edit this data", Nothing, Nothing, False)
						Return procStatus
					End If

				End If

				' Javascript waitcursor at calling level may not work, hence use javascript rather than .Net hour glass
				RENNONOR.ShowDALHourGlass?.Invoke()

				Dim dbConn As New Connection
				Dim cmd As New Microsoft.Data.SqlClient.SqlCommand()
				' Ticks passed to Finalise for timing; earlier exits pass Nothing instead.
				Dim start_ts As Long = Date.Now.Ticks
				_infoMessage = New StringBuilder()
				Try
					' A failed open becomes an exception handled by the general Catch below.
					If Not dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dbConn.ConnectionError)
					With cmd
						.Connection = dbConn.Conn
						.CommandType = CommandType.StoredProcedure
						.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessTaxReturnComplexity_Refresh)
						.CommandText = procStatus.ProcName
						.Parameters.AddRange(parameters.ToArray())

						' Attached before execution so messages raised during the procedure are
						' captured.
						AddHandler .Connection.InfoMessage, AddressOf Proc_InfoMessage
						.ExecuteNonQuery()
					End With

					' The expiry record is saved only outside web mode.
					If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_ProcessTaxReturnComplexity_Refresh)
					procStatus.Finalise(composite_username, start_ts, Nothing, Nothing, Nothing, False)

				Catch ex As Microsoft.Data.SqlClient.SqlException
					' SQL errors go in their own Finalise slot, apart from other exceptions.
					procStatus.Finalise(composite_username, start_ts, Nothing, Nothing, ex, False)

				Catch ex As Exception
					procStatus.Finalise(composite_username, start_ts, Nothing, ex, Nothing, False)

				Finally
					' Set in Finally so messages gathered before a failure are still returned.
					procStatus.Information = _infoMessage

					' Detaching stops the connection from holding a reference to this instance.
					If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

					CacheExpiry.ExpireProcessRelatedCache()

					If dbConn IsNot Nothing Then dbConn.CloseConn()
					dbConn.Dispose()
				End Try

				Return procStatus

			Finally
				' Runs on every exit, including the early security returns.
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try
		End Function

		''' <summary>
		''' Appends each message on its own line; depends on Execute creating _infoMessage before
		''' the handler is attached.
		''' </summary>
		Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As Microsoft.Data.SqlClient.SqlInfoMessageEventArgs)
			_infoMessage.AppendLine(e.Message)
		End Sub

	End Class

End Namespace
