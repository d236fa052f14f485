Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.GeneralHelpers
Imports Microsoft.Data

Namespace DAL.Silos.ProjectType
	''' <summary>
	''' Data Access Layer (DAL) class, has public functions to return cache objects (each cache is constructed of a DataTable, Parameters plus metadata)
	''' </summary>
	Public Class API

#Region "  Constants & Variables"

		Private ReadOnly _appDbCredentials As AppDBCredentials

		Enum stepStatusType
			TimedOut = -2
			Failed = -1
			NotExecuted = 0
			Executing = 1
			Executed = 2
		End Enum

		'Cache item collection - holds all caches for this object
		Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)

		'Name of CacheItemList
		Friend Property CacheName As String = "ProjectType"

#End Region

#Region "  Constructors & Indexers"

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		''' <summary>
		''' Return true if cache object with specified ID exists in CacheItemList[any age], false otherwise
		''' </summary>
		''' <param name="id">Cache object ID</param>
		Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				Dim o = From item In CacheItemList Where item.CacheItemID = id
				' The test is Count = 1, so an ID held by two items reports False. IDs come from
				' DateTime ticks, so two loads in one tick share an ID.
				Return o.Count = 1
			End Get
		End Property

#End Region

#Region "  Public Functions"

		''' <summary>
		''' Public function to return CacheItem [see cache object definition for explanation of parameters], checks whether related CacheItem exists in CacheItemList
		''' </summary>
		Public Function [Get] _
		(Optional IsActive As Boolean = Nothing _
		, Optional ProjectTypeID As Integer? = Nothing _
		, Optional TaxAuthorityID As Integer? = Nothing _
		) As CacheItem

			' Optional Booleans defaulting to Nothing arrive as False, which the filters treat as
			' no restriction. FilterExtensionTypeID is always Nothing from this API.
			Dim myCacheItem As New CacheItem(IsActive, ProjectTypeID, TaxAuthorityID, Nothing)
			myCacheItem.ProcName = "usp_GetProjectType"
			myCacheItem.RootName = "ProjectType"
			myCacheItem.RootDisplayName = "ProjectType"

			Dim callerName As String = Nothing
			RENNONOR.LastActivityDateTime = DateTime.Now

			Try

				'Expire any 'old' CacheItems
				For n = 1 To CacheItemList.Count
					Dim taken As CacheItem = Nothing
					If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
				Next

				For Each existingItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
					' A truncated item holds only its first MaxRows rows, so it is reused only
					' when every criterion matches exactly. A broader request could miss rows that
					' were cut off.
					If existingItem.IsMaxRows Then
						If _
						 ExactMatch(existingItem.IsActive, IsActive) _
						 AndAlso _
						 ExactMatch(existingItem.ProjectTypeID, ProjectTypeID) _
						 AndAlso _
						 ExactMatch(existingItem.TaxAuthorityID, TaxAuthorityID) _
						Then
							' Returned as stored without ApplyLinq, so the caller receives the
							' cached instance itself.
							Return existingItem
						Else
							Continue For
						End If
					End If
					If (Not existingItem.IsActive OrElse existingItem.IsActive = IsActive) _
					   AndAlso (Not existingItem.ProjectTypeID.HasValue OrElse _
					   ExactMatch(existingItem.ProjectTypeID, ProjectTypeID)) _
					   AndAlso (Not existingItem.TaxAuthorityID.HasValue OrElse _
					   ExactMatch(existingItem.TaxAuthorityID, TaxAuthorityID)) _
					Then
						Return existingItem.ApplyLinq(IsActive _
						, ProjectTypeID _
						, TaxAuthorityID _
						)
					End If

				Next

				If myCacheItem.MasterData Is Nothing Then

					myCacheItem.CacheItemID = DateTime.Now.Ticks
					myCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(45664)
					myCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(45664)
					myCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(45664)

					Dim objConnection As New Connection(), objCommand As SqlClient.SqlCommand
					Dim objDataAdapter As New SqlClient.SqlDataAdapter(), objDataTable As New DataTable

					' Define the SQL Parameters
					myCacheItem.Parameters = myCacheItem.SQLParameters

					Dim startAt As Long = DateTime.Now.Ticks

					Try
						RENNONOR.ShowDALHourGlass?.Invoke()

						If Not objConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then

							Throw New Exception(objConnection.ConnectionError)
						Else
							objCommand = New SqlClient.SqlCommand With {
						.Connection = objConnection.Conn,
						.CommandType = CommandType.StoredProcedure,
						.CommandTimeout = myCacheItem.QueryTimeout,
						.CommandText = myCacheItem.ProcName
					}
							' SQLParameters builds new SqlParameter objects on every read. A fresh
							' set is needed here because one SqlParameter cannot sit in two
							' parameter collections, and Parameters already holds the earlier set.
							objCommand.Parameters.AddRange(myCacheItem.SQLParameters.ToArray)
							objDataAdapter.SelectCommand = objCommand

							' Execute the command
							objDataTable.BeginLoadData()
							objDataAdapter.Fill(objDataTable)
							objDataTable.EndLoadData()


						End If

						' Check if the result set is greater than the maximum expected. If yes then set it to the maximum
						If objDataTable.Rows.Count > myCacheItem.MaxRows _
							Then
							myCacheItem.IsMaxRows = True
							objDataTable = (From row In objDataTable Take myCacheItem.MaxRows).CopyToDataTable
						End If

						' Load the data into cache

						myCacheItem.MasterData = objDataTable
						CacheItemList.Add(myCacheItem)

						myCacheItem.Finalise(callerName, startAt)

					Catch ex As SqlClient.SqlException

						myCacheItem.Finalise(callerName, startAt, nSqlException:=ex)

					Catch ex As Exception

						myCacheItem.Finalise(callerName, startAt, nException:=ex)

					Finally
						If objConnection IsNot Nothing Then objConnection.CloseConn()
						objConnection.Dispose()
						objDataAdapter.Dispose()
					End Try

					' On failure the item is returned without filtering and without the max-rows
					' callback.
					If Not myCacheItem.Success Then
						Return myCacheItem
					End If
				End If

				If myCacheItem.IsMaxRows Then
					RENNONOR.HandleDALIsMaxRows?.Invoke(myCacheItem)
				End If

				' ApplyLinq builds new DataTables, so the caller never shares the cached
				' MasterData.
				Return myCacheItem.ApplyLinq(IsActive _
				, ProjectTypeID _
				, TaxAuthorityID _
				)
			Finally
				' Runs on every exit, including early returns and exceptions. Show is only called
				' when a query runs, so Hide can run without a matching Show.
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try

		End Function

#End Region

	End Class
End Namespace
