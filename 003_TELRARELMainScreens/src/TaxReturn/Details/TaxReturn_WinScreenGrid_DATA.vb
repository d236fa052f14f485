' Holds the shared win screen grid cache entry and reports whether it still exists and is
' unexpired.
Imports TELRAREL.Common.DAL.Framework

Namespace TaxReturn.Details
	Module TaxReturn_WinScreenGrid_DATA
		Public Property CacheItem As CacheItem

		Public Function IsValid() As Boolean
			If CacheItem Is Nothing Then Return False
			' An expiry equal to the current time already counts as stale; clearing makes later
			' calls fail at the null check.
			If Common.Helpers.RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= DateTime.Now Then
				CacheItem = Nothing
				Return False
			End If

			Return True
		End Function
	End Module
End Namespace
