Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent

Namespace DAL.Silos.TaxAlimony_PaidSimpleList
	Public Class API

#Region " Constructor and data "

		Sub New(appDbCredentials As Framework.AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		' Private passed database credentials
		Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

#End Region

#Region " Get "

		Public Function [Get](Optional ByVal TaxReturnID As Integer? = Nothing, Optional ByVal WebUID As Integer? = Nothing) As CacheItem

			' Create a new item for this data request
			Dim i As New CacheItem(TaxReturnID) With {
				.ProcName = "usp_GetTaxAlimony_PaidSimpleList",
				.RootName = "TaxAlimony_PaidSimpleList",
				.RootDisplayName = "TaxAlimony_PaidSimpleList"
			}

			Dim username As String = Nothing
			Helpers.RENNONOR.LastActivityDateTime = DateTime.Now
			Try

				If Helpers.RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
					i.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
					Return i
				End If

				If WebUID.HasValue Then
					Dim DBUserQuery = Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
					If Not DBUserQuery.Success Then
						i.Finalise(username, Nothing, DBUserQuery.ExtendedErrorMessage, Nothing, Nothing, False)
						Return i
					Else
						username = DBUserQuery.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
					End If
				End If

				' Housekeep any expired items
				For n = 1 To CacheItemList.Count
					Dim taken As CacheItem = Nothing
					If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
				Next

				' Find the most recent (if multiple records exist - there should only be one as we enforce a single record/expiry per caller parameters) unexpired item in the list for this set of parameters
				' TaxReturnID
				For Each item In (From x In CacheItemList
					Order By
						x.ExpiryDateTime Descending)
					' Test if we have a parameter match
					If item.IsMaxRows Then
						If Not Helpers.GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
							Continue For
						Else
							i = item
							Exit For
						End If
					Else
						If Helpers.GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
							i = item
							Exit For
						End If
					End If
				Next

				' Check if we found existing cached data
				If i.MasterData Is Nothing Then

					' Use helper routine so that shared Cache Preferences which may be overriden by AppCache.vb can be used from the one central location.
					i.CacheItemID = DateTime.Now.Ticks
					i.QueryTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxAlimony_PaidSimpleList)
					i.CacheExpiryMins = Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxAlimony_PaidSimpleList)
					i.MaxRows = Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxAlimony_PaidSimpleList)

					Dim objConn As New Framework.Connection
					Dim cmdSQL As SqlCommand
					Dim daSQL As New SqlDataAdapter
					Dim dt As New DataTable
					Dim startQueryTime As Long = DateTime.Now.Ticks

					i.Parameters = i.SQLParameters

					Try

						'show hourglass
						Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

						' Attempt DB connection and throw error if we cannot connect to our DB
						If Not objConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
							Throw New Exception(objConn.ConnectionError)
						Else
							cmdSQL = New SqlCommand With {
								.Connection = objConn.Conn,
								.CommandType = CommandType.StoredProcedure,
								.CommandTimeout = i.QueryTimeout,
								.CommandText = i.ProcName
							}
							cmdSQL.Parameters.AddRange(i.SQLParameters.ToArray)
							daSQL.SelectCommand = cmdSQL
							' Begin load speed update
							dt.BeginLoadData()
							' Load the data
							daSQL.Fill(dt)
							' End load speed update
							dt.EndLoadData()

							' Check for Maxrows
							If dt.Rows.Count > i.MaxRows Then
								i.IsMaxRows = True
								dt = dt.AsEnumerable.Take(i.MaxRows).CopyToDataTable
							End If

							' Set the master data copy
							i.MasterData = dt

							' Add this item to the cache
							CacheItemList.Add(i)

							' Return the query result
							i.Finalise(username, startQueryTime, Nothing, Nothing, Nothing, False)

						End If

					Catch ex As SqlException
						i.Finalise(username, startQueryTime, Nothing, Nothing, ex, False)
					Catch ex As Exception
						i.Finalise(username, startQueryTime, Nothing, ex, Nothing, False)
					Finally
						If objConn IsNot Nothing Then
							objConn.CloseConn()
						End If
						objConn.Dispose()
						daSQL.Dispose()
					End Try

					If Not i.Success Then
						Return i
					End If

				End If

				' Check for Maxrows
				If i.IsMaxRows Then
					Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(i)
				End If

				Return i.ApplyLinq(WebUID)

			Finally

				'hide hourglass
				Helpers.RENNONOR.HideDALHourGlass?.Invoke()

			End Try

		End Function

		Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "TaxAlimony_PaidSimpleList"

#End Region

#Region " CacheExists "

		Default ReadOnly Property CacheExists(ByVal id As Long) As Boolean
			Get
				Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
			End Get
		End Property

#End Region

	End Class
End Namespace
