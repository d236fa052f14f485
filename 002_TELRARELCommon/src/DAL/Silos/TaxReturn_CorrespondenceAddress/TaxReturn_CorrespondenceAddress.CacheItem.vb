' Builds the query parameter for a cache entry keyed by TaxReturnID, and ApplyLinq derives a
' per-user copy of a cached correspondence-address table. ApplyLinq copies the cache metadata onto
' a new item with the same TaxReturnID. It then either filters the rows by the client IDs the user
' may see or copies every row, so the cached original is left unchanged.
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_CorrespondenceAddress

	Public Class CacheItem
		Inherits TELRAREL.Common.DAL.Framework.CacheItem

		Public Property TaxReturnID As Integer?

		''' <summary>
		''' The list is rebuilt on each read, so every caller gets its own list with one Int input
		''' parameter for TaxReturnID; a Nothing TaxReturnID is passed to CreateParameter as it is.
		''' </summary>
		Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
			Get
				Return New List(Of SqlParameter) From {
					TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, Me.TaxReturnID)
				}
			End Get
		End Property

		Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
			Get
				Dim oL As New List(Of SqlParameter)
				oL.AddRange(Me.SQLParameters)
				Return oL
			End Get
		End Property

		Public Sub New()
			MyBase.New
		End Sub

		Public Sub New(ByVal TaxReturnID As Integer?)
			MyBase.New
			Me.TaxReturnID = TaxReturnID
		End Sub

		Public Function ApplyLinq(ByVal WebUID As Integer?) As CacheItem
			Dim oCacheItem As New CacheItem(Me.TaxReturnID)

			oCacheItem.CacheItemID = Me.CacheItemID
			oCacheItem.CacheExpiryMins = Me.CacheExpiryMins
			oCacheItem.ExpiryDateTime = Me.ExpiryDateTime
			oCacheItem.ProcName = Me.ProcName
			oCacheItem.RootName = Me.RootName
			oCacheItem.RootDisplayName = Me.RootDisplayName
			oCacheItem.IsMaxRows = Me.IsMaxRows

			' The allowed client IDs are the distinct CLIENTID values from the row-security data
			' for WebUID; the list stays empty when WebUID is Nothing.
			Dim oClientList As New List(Of Integer?)
			If WebUID.HasValue Then
				oClientList = TELRAREL.Common.Helpers.GeneralHelpers.DistinctValues(Of Integer?)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, TELRAREL.Common.DAL.Silos.RowSecurity.Fields.CLIENTID)
			End If

			If WebUID.HasValue Then
				Dim oFiltered As IEnumerable(Of DataRow)
				Try
                    ' A row is kept when its CLIENTID is null or is in the allowed list; with
                    ' allowed IDs {3, 7}, rows with CLIENTID 3, 5 and null keep 3 and null.
                    oFiltered = (From row In (From row In Me.MasterData Where (If(WebUID.HasValue = False OrElse row.Field(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_CorrespondenceAddress.Fields.CLIENTID).HasValue = False, True, oClientList.Contains(row.Field(Of Integer?)(TELRAREL.Common.DAL.Silos.TaxReturn_CorrespondenceAddress.Fields.CLIENTID))))) Select row)
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for TaxReturn_CorrespondenceAddress", ex)
				End Try
				If oFiltered IsNot Nothing AndAlso oFiltered.Count > 0 Then
					oCacheItem.MasterData = oFiltered.CopyToDataTable()
				Else
					' CopyToDataTable cannot build a table from an empty sequence, so when no rows
					' pass, the new item gets a clone that has the columns but no rows.
					oCacheItem.MasterData = Me.MasterData.Clone()
				End If
			Else
				oCacheItem.MasterData = Me.MasterData.Copy()
			End If

			Return oCacheItem
		End Function

	End Class

End Namespace
