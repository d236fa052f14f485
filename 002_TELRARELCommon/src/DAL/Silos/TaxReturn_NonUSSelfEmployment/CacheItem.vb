' Caches one result set of non-US self-employment tax return rows, keyed by a nullable
' TaxReturnID. SQLParameters turns that key into the single stored-procedure parameter. ApplyLinq
' gives each caller its own copy of the cached MasterData, trimmed to the client rows that web
' user may see. The Fields module lists the column names the rows are read by.
Namespace DAL.Silos.TaxReturn_NonUSSelfEmployment
Public Class CacheItem
	Inherits TELRAREL.Common.DAL.Framework.CacheItem

	''' <summary>
	''' TaxReturnID is the cache key and the only query parameter; it is passed on unchanged,
	''' Nothing included.
	''' </summary>
	Property TaxReturnID As Nullable(Of Integer)

	''' <summary>
	''' A new list is built on every read, so a caller that changes the returned list does not
	''' change later reads.
	''' </summary>
	Public ReadOnly Property SQLParameters() As List(Of Microsoft.Data.SqlClient.SqlParameter)
		Get
			Dim parameters = New List(Of Microsoft.Data.SqlClient.SqlParameter)
			parameters.Add(TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", System.Data.SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
			Return parameters
		End Get
	End Property

	''' <summary>
	''' Copies SQLParameters into one more new list.
	''' </summary>
	Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
		Get
			Dim l = New List(Of Microsoft.Data.SqlClient.SqlParameter)
			l.AddRange(SQLParameters)
			Return l
		End Get
	End Property

	Public Sub New()
	End Sub
	Public Sub New(TaxReturnID As Nullable(Of Integer))
		Me.TaxReturnID = TaxReturnID
	End Sub
	''' <summary>
	''' The new item gets this item's cache metadata but its own MasterData. With a WebUID it keeps
	''' rows whose CLIENTID is null or allowed: with allowed {5, 7}, rows with CLIENTID 5, 9 and
	''' null keep 5 and null.
	''' </summary>
	Public Function ApplyLinq(WebUID As Nullable(Of Integer)) As CacheItem
		Dim item = New CacheItem(TaxReturnID)
		item.CacheItemID = CacheItemID
		item.CacheExpiryMins = CacheExpiryMins
		item.ExpiryDateTime = ExpiryDateTime
		item.ProcName = ProcName
		item.RootName = RootName
		item.RootDisplayName = RootDisplayName
		item.IsMaxRows = IsMaxRows

		Dim ClientIDList As List(Of Nullable(Of Integer)) = New List(Of Nullable(Of Integer))
		If WebUID.HasValue Then
			' The allowed client IDs are the distinct CLIENTID values row security returns for
			' this web user.
			ClientIDList = TELRAREL.Common.Helpers.GeneralHelpers.DistinctValues(Of Nullable(Of Integer))(TELRAREL.Common.Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, DAL.Silos.RowSecurity.Fields.CLIENTID)
		End If

		If WebUID.HasValue Then
			Dim x As IEnumerable(Of System.Data.DataRow)
			Try
				x = From row In Me.MasterData.AsEnumerable
						Where Not WebUID.HasValue OrElse Not row.Field(Of Nullable(Of Integer))(DAL.Silos.TaxReturn_NonUSSelfEmployment.Fields.CLIENTID).HasValue OrElse ClientIDList.Contains(row.Field(Of Nullable(Of Integer))(DAL.Silos.TaxReturn_NonUSSelfEmployment.Fields.CLIENTID))
						Select row
			Catch ex As Exception
				Throw New Exception("Linq filtering exception for TaxReturn_NonUSSelfEmployment", ex)
			End Try

			' CopyToDataTable throws when there are no rows, so Clone is used instead: it gives an
			' empty table with the same columns.
			If Not x Is Nothing AndAlso x.Count > 0 Then
				item.MasterData = x.CopyToDataTable
			Else
				item.MasterData = Me.MasterData.Clone
			End If

		Else
			' With no WebUID every row is copied, so the caller's changes do not reach the cached
			' table.
			item.MasterData = Me.MasterData.Copy
		End If

		Return item
	End Function

End Class

Public Module Fields
	Public CLIENTID As String = "CLIENTID"
	Public NONUSSELFEMPLOYMENTYNANSWERID As String = "NONUSSELFEMPLOYMENTYNANSWERID"
	Public TAXRETURNID As String = "TAXRETURNID"
	Public TAXYEAR As String = "TAXYEAR"
	Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
	Public HASTAXSELFEMPLOYMENT_NONUS As String = "HASTAXSELFEMPLOYMENT_NONUS"
	Public WINSCREENID As String = "WINSCREENID"
	Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
	Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
	Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
	Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
End Module

End Namespace
