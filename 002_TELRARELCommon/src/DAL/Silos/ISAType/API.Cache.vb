Namespace DAL.Silos.ISAType

	''' <summary>
	''' Reads ISA types through usp_GetISAType and keeps each result in CacheItemList until its
	''' ExpiryDateTime passes. Every request gets a filtered copy of a cached item.
	''' </summary>
	Public Class API

#Region "Cache"

		Private ReadOnly _appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials

		Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "ISAType"
		Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				' True only when exactly one cached item has this id. No match and duplicate ids
				' both give False.
				Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
			End Get
		End Property

#End Region

#Region "Methods"

		Public Sub New(appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		Public Function [Get](
			Optional ISATypeID? As Integer = Nothing,
			Optional WebUID? As Integer = Nothing
		) As CacheItem

			' MasterData stays Nothing unless a cached match replaces this item, and that is what
			' triggers the server fetch below.
			Dim currentCacheItem As New CacheItem(ISATypeID)
			currentCacheItem.ProcName = "usp_GetISAType"
			currentCacheItem.RootName = "ISAType"
			currentCacheItem.RootDisplayName = "ISAType"
			Dim CompositeUsername As String = Nothing

			''' used to check if Job can be forcibly closed
			Helpers.RENNONOR.LastActivityDateTime = Date.Now
			Try

				''' if we are using row security and no WebUID was supplied, just return a new cache object containing no data.
				If Helpers.RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
					' With row security on, a call without WebUID gets an empty result without
					' touching the cache or the database.
					currentCacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
					Return currentCacheItem
				End If

				If WebUID.HasValue Then
					''' no need to worry about caching here as we look the user up in SQL using a static method.
					Dim dbuserResult As TELRAREL.Common.DAL.Framework.CacheItem = Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
					If Not dbuserResult.Success Then
						''' DBUser_DALSecurity.Get will have logged the error for us
						currentCacheItem.Finalise(CompositeUsername, Nothing, dbuserResult.ExtendedErrorMessage, Nothing, Nothing, False)
						Return currentCacheItem
					End If
					' Only the first row is read, and this username is passed to every Finalise
					' call for the request.
					CompositeUsername = dbuserResult.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
				End If

				''' ensure we are dealing with the latest cache list before doing any look ups
				For n = 1 To CacheItemList.Count
					' Expired items are removed before matching, so a stale item is never
					' returned.
					Dim taken As CacheItem = Nothing
					If Me.CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then Me.CacheItemList.Add(taken)
				Next

				''' loop through available cached items first looking for one that has the exact same ISATypeID as the one requested.
				For Each item In (From i In Me.CacheItemList Order By i.ExpiryDateTime Descending)
					' A truncated item holds only MaxRows rows, so it may answer only the
					' identical request. A complete item fetched without an ISATypeID can be
					' filtered to any id.
					If item.IsMaxRows Then
						''' only match if the request was for MaxRows too and with explicit same parameters.
						If Helpers.GeneralHelpers.ExactMatch(item.ISATypeID, ISATypeID) Then
							currentCacheItem = item
							Exit For
						End If
					Else
						''' also match if the we got all rows, unless the request was for an explicit parameter, in which case only ever match on exact item.
						If Not item.ISATypeID.HasValue OrElse Helpers.GeneralHelpers.ExactMatch(item.ISATypeID, ISATypeID) Then
							currentCacheItem = item
							Exit For
						End If
					End If
				Next

				''' if we didn't find one then get one from the server
				If currentCacheItem.MasterData Is Nothing Then
					' The fetch time in ticks becomes the id that CacheExists looks for.
					currentCacheItem.CacheItemID = Date.Now.Ticks
					currentCacheItem.QueryTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetISAType)
					currentCacheItem.CacheExpiryMins = Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetISAType)
					currentCacheItem.MaxRows = Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetISAType)

					Dim currentCon As New TELRAREL.Common.DAL.Framework.Connection
					Dim Cmd As SqlClient.SqlCommand
					Dim Adapter As New SqlClient.SqlDataAdapter
					Dim masterData As New DataTable
					Dim startTics As Long = Date.Now.Ticks
					currentCacheItem.Parameters = currentCacheItem.SQLParameters

					Try
						Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
						If Not currentCon.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
							Throw New System.Exception(currentCon.ConnectionError)
						End If
						Cmd = New SqlClient.SqlCommand
						Cmd.Connection = currentCon.Conn
						Cmd.CommandType = CommandType.StoredProcedure
						Cmd.CommandTimeout = currentCacheItem.QueryTimeout
						Cmd.CommandText = currentCacheItem.ProcName
						Cmd.Parameters.AddRange(currentCacheItem.SQLParameters.ToArray)

						Adapter.SelectCommand = Cmd

						masterData.BeginLoadData()
						Adapter.Fill(masterData)
						masterData.EndLoadData()
						Dim numberOfRows As Integer = masterData.Rows.Count
						' For example, with MaxRows 500 and 620 rows returned, the first 500 are
						' kept and IsMaxRows is set.
						If numberOfRows > currentCacheItem.MaxRows Then
							currentCacheItem.IsMaxRows = True
							masterData = masterData.AsEnumerable.Take(currentCacheItem.MaxRows).CopyToDataTable
						End If
						''' ensure full cache list is refreshed before adding new data
						currentCacheItem.MasterData = masterData
						' The item is cached only after a successful fill. On failure nothing is
						' added and the failed item is returned below.
						Me.CacheItemList.Add(currentCacheItem)
						currentCacheItem.Finalise(CompositeUsername, startTics, Nothing, Nothing, Nothing, False)
					Catch ex As SqlClient.SqlException
						currentCacheItem.Finalise(CompositeUsername, startTics, Nothing, Nothing, ex, False)
					Catch ex As System.Exception
						currentCacheItem.Finalise(CompositeUsername, startTics, Nothing, ex, Nothing, False)
					Finally
						If currentCon IsNot Nothing Then
							currentCon.CloseConn()
						End If
						currentCon.Dispose()
						Adapter.Dispose()
					End Try
					If Not currentCacheItem.Success Then
						Return currentCacheItem
					End If
				End If

				If currentCacheItem.IsMaxRows Then
					Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(currentCacheItem)
				End If

				''' always call ApplyLinq even if LinqParameters is empty as we don't want to return the originally cached object.
				Return currentCacheItem.ApplyLinq(ISATypeID)
			Finally
				Helpers.RENNONOR.HideDALHourGlass?.Invoke()
			End Try

		End Function

#End Region

	End Class
End Namespace
