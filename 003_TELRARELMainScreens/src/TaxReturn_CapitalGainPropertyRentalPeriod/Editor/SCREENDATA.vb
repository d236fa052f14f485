' Keeps the screen record's cache entry and checks that it is still usable, in the same way the
' grid list's entry is checked.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_CapitalGainPropertyRentalPeriod.Editor

Module SCREENDATA

#Region "Cache Management"
	Public Property CacheItem As CacheItem

	Public Function IsValid() As Boolean
		If CacheItem Is Nothing Then Return False
		' An expiry equal to now already counts as stale, and Or evaluates both tests even when
		' the first one fails.
		If Not RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyRentalPeriod.CacheExists(CacheItem.CacheItemID) Or DateTime.Compare(CacheItem.ExpiryDateTime, DateTime.Now) <= 0 Then
			CacheItem = Nothing
			Return False
		End If
		Return True
	End Function

#End Region

End Module

End Namespace
