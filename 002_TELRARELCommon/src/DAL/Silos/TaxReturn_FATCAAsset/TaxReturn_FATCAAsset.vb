' Holds cached tax-return asset rows keyed by a nullable tax return ID and narrows them to what a
' given web user may see. The cache item turns that ID into its one SQL parameter. ApplyLinq
' copies the cache settings into a new item, then filters MasterData by the client IDs that the
' row-security lookup returns for the WebUID. The Fields module supplies the column names the
' filter reads.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework

Namespace DAL.Silos.TaxReturn_FATCAAsset

	Public Class CacheItem : Inherits DAL.Framework.CacheItem

		Public Property TaxReturnID As System.Nullable(Of Integer)

		Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
			Get
				Dim result As New List(Of SqlParameter)
				' A null TaxReturnID is handed to CreateParameter unchanged.
				result.Add(Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
				Return result
			End Get
		End Property

		Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
			Get
				Dim result As New List(Of SqlParameter)
				' Gives a new list holding the same parameters as SQLParameters, so callers can
				' add to it without touching the original list.
				result.AddRange(SQLParameters)
				Return result
			End Get
		End Property

		Public Sub New(ByVal TaxReturnID As System.Nullable(Of Integer))
			MyBase.New
			Me.TaxReturnID = TaxReturnID
			Return
		End Sub

		Public Sub New()
			MyBase.New
			Return
		End Sub

		''' <summary>
		''' Builds and returns a new item, so this item's MasterData stays untouched.
		''' </summary>
		Public Overloads Function ApplyLinq(ByVal WebUID As System.Nullable(Of Integer)) As CacheItem
			Dim LinqCacheItem As New CacheItem(TaxReturnID)
			With Me
				LinqCacheItem.CacheItemID = .CacheItemID
				LinqCacheItem.CacheExpiryMins = .CacheExpiryMins
				LinqCacheItem.ExpiryDateTime = .ExpiryDateTime
				LinqCacheItem.ProcName = .ProcName
				LinqCacheItem.RootName = .RootName
				LinqCacheItem.RootDisplayName = .RootDisplayName
				LinqCacheItem.IsMaxRows = .IsMaxRows

			End With

			Dim RLClientIDs As New List(Of System.Nullable(Of Integer))

			If WebUID.HasValue = True Then
				RLClientIDs = Common.Helpers.GeneralHelpers.DistinctValues(
                Common.Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
			End If

			If WebUID.HasValue Then
				Dim LinqResult As IEnumerable(Of DataRow)
				Try
					' A row with a null CLIENTID always passes. Otherwise its ID must be among the
					' allowed IDs: with allowed {5, 7}, rows with 5, 7 or null stay and a row with
					' 9 is dropped.
					LinqResult = From row In MasterData
													 Where (If(WebUID.HasValue AndAlso row.Field(Of System.Nullable(Of Integer))(Fields.CLIENTID).HasValue, RLClientIDs.Contains(row.Field(Of System.Nullable(Of Integer))(Fields.CLIENTID)), True))
													 Select row
				Catch ex As Exception
					Throw New Exception("Linq filtering exception for TaxReturn_FATCAAsset", ex)
				End Try

				' CopyToDataTable throws on an empty sequence, so Clone is used instead to give an
				' empty table with the same columns.
				If LinqResult Is Nothing = False AndAlso LinqResult.Count > 0 Then
					LinqCacheItem.MasterData = LinqResult.CopyToDataTable
				Else
					LinqCacheItem.MasterData = MasterData.Clone
				End If
			Else
				' With no WebUID, no filtering is done and every row is copied.
				LinqCacheItem.MasterData = MasterData.Copy
			End If

			Return LinqCacheItem
		End Function

	End Class

End Namespace

Namespace DAL.Silos.TaxReturn_FATCAAsset

	Public Module Fields

		Public CLIENTID As String = "CLIENTID"
		Public FATCAASSETYNANSWERID As String = "FATCAASSETYNANSWERID"
		Public TAXRETURNID As String = "TAXRETURNID"
		Public TAXYEAR As String = "TAXYEAR"
		Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
		Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
		Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
		Public WINSCREENID As String = "WINSCREENID"
		Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
		Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
		Public FBARASSETCOUNTRYTEXT As String = "FBARASSETCOUNTRYTEXT"


	End Module

End Namespace
