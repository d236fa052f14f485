' Keeps shared cache entries for the complexity grid and an optional override project complexity
' list, reporting whether both are usable and clearing whichever is stale.
Imports TELRAREL.Common.DAL.Framework

Namespace TaxReturn.Details
	Module TaxReturnComplexityGrid_DATA
		Public Property CacheItem As CacheItem
		Public Property OverrideProjectComplexityID_CACHEITEM As CacheItem

		Public Function IsValid() As Boolean
			If CacheItem Is Nothing Then Return False
			' When the main entry is stale, the override is neither checked nor cleared in this
			' call.
			If Common.Helpers.RENNONOR.DataLayer.TaxReturnComplexity.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= DateTime.Now Then
				CacheItem = Nothing
				Return False
			ElseIf OverrideProjectComplexityID_CACHEITEM IsNot Nothing AndAlso (Common.Helpers.RENNONOR.DataLayer.ProjectComplexity.CacheExists(OverrideProjectComplexityID_CACHEITEM.CacheItemID) = False Or OverrideProjectComplexityID_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
				OverrideProjectComplexityID_CACHEITEM = Nothing
				Return False
			End If

			Return True
		End Function
	End Module
End Namespace
