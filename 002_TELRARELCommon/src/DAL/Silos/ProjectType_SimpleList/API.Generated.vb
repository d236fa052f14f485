Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.GeneralHelpers
Imports Microsoft.Data

Namespace DAL.Silos.ProjectType_SimpleList
	''' <summary>
	''' Data Access Layer (DAL) class, has public functions to return cache objects (each cache is constructed of a DataTable, Parameters plus metadata)
	''' </summary>
	Public Class API

#Region "  Constants & Variables"

		Private ReadOnly _appDbCredentials As AppDBCredentials

		'Cache item collection - holds all caches for this object
		Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)

		'Name of CacheItemList
		Friend Property CacheName As String = "ProjectType_SimpleList"

#End Region

#Region "  Constructors & Indexers"

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		''' <summary>
		''' Return true if cache object with specified ID exists in CacheItemList[any age], false otherwise
		''' </summary>
		''' <param name="id">Cache object ID</param>
		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				Dim o = From item In CacheItemList Where item.CacheItemID = id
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
		, Optional HasNoParentProject As Boolean = Nothing _
		) As CacheItem

			' Optional Booleans defaulting to Nothing arrive as False, which the filters read as
			' no restriction.
			Dim myCacheItem As New CacheItem(IsActive, ProjectTypeID, TaxAuthorityID, HasNoParentProject)
			myCacheItem.ProcName = "usp_GetProjectType_SimpleList"
			myCacheItem.RootName = "ProjectType_SimpleList"
			myCacheItem.RootDisplayName = "ProjectType_SimpleList"

			Dim callerName As String = Nothing
			RENNONOR.LastActivityDateTime = DateTime.Now

			Try

				'Expire any 'old' CacheItems
				For n = 1 To CacheItemList.Count
					Dim taken As CacheItem = Nothing
					If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
				Next

				For Each existingItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
					' Same exact-match rule for truncated items, now including HasNoParentProject.
					If existingItem.IsMaxRows Then
						If _
						 ExactMatch(existingItem.IsActive, IsActive) _
						 AndAlso _
						 ExactMatch(existingItem.ProjectTypeID, ProjectTypeID) _
						 AndAlso _
						 ExactMatch(existingItem.TaxAuthorityID, TaxAuthorityID) _
						 AndAlso _
						 ExactMatch(existingItem.HasNoParentProject, HasNoParentProject) _
						Then
							' Adopts the cached item instead of returning it, so the result still
							' passes through ApplyLinq and the caller gets a filtered copy.
							myCacheItem = existingItem
							Exit For
						Else
							Continue For
						End If
					End If
					' An unset criterion on the cached item (False or Nothing) means it was loaded
					' unrestricted, so it can serve narrower requests. For example, an item cached
					' with TaxAuthorityID Nothing serves a request for TaxAuthorityID 7. A cached
					' True or a set ID serves only a matching request.
					If (Not existingItem.IsActive OrElse existingItem.IsActive = IsActive) _
					   AndAlso (Not existingItem.ProjectTypeID.HasValue OrElse _
					   ExactMatch(existingItem.ProjectTypeID, ProjectTypeID)) _
					   AndAlso (Not existingItem.TaxAuthorityID.HasValue OrElse _
					   ExactMatch(existingItem.TaxAuthorityID, TaxAuthorityID)) _
					   AndAlso (Not existingItem.HasNoParentProject OrElse _
					   existingItem.HasNoParentProject = HasNoParentProject) _
					Then
						myCacheItem = existingItem
						Exit For
					End If

				Next

				' MasterData is still Nothing only when no cached item was adopted, because items
				' enter CacheItemList only after MasterData is set.
				If myCacheItem.MasterData Is Nothing Then

					myCacheItem.CacheItemID = DateTime.Now.Ticks
					myCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProjectType_SimpleList)
					myCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProjectType_SimpleList)
					myCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProjectType_SimpleList)

					Dim objConnection As New Connection(), objCommand As SqlClient.SqlCommand
					Dim objDataAdapter As New SqlClient.SqlDataAdapter(), objDataTable As New DataTable

					Dim startAt As Long = DateTime.Now.Ticks

					' Define the SQL Parameters
					myCacheItem.Parameters = myCacheItem.SQLParameters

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
							' Example: MaxRows 200 and 250 rows fetched keeps the first 200 and
							' sets IsMaxRows. Only these rows are cached.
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

					If Not myCacheItem.Success Then
						Return myCacheItem
					End If
				End If

				' Also fires for an adopted truncated item, so the callback runs on every cache
				' hit of such an item.
				If myCacheItem.IsMaxRows Then
					RENNONOR.HandleDALIsMaxRows?.Invoke(myCacheItem)
				End If

				Return myCacheItem.ApplyLinq(IsActive _
				, ProjectTypeID _
				, TaxAuthorityID _
				, HasNoParentProject _
				)
			Finally
				' Hides on every exit, even when no query ran and Show was never called.
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try

		End Function

#End Region

	End Class
End Namespace
