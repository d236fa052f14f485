' Tracks the grid's cached list entry and reports whether it can still be used, clearing it once
' the data layer no longer holds it or its expiry has passed.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_CapitalGainPropertyRentalPeriod.Editor

Module Grid_DATA
#Region "Cache Management"
	Public Property CacheItem As CacheItem

	Public Function IsValid() As Boolean
		If CacheItem Is Nothing Then Return False
		If Not RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod_List.CacheExists(CacheItem.CacheItemID) Or DateTime.Compare(CacheItem.ExpiryDateTime, DateTime.Now) <= 0 Then
			CacheItem = Nothing
			Return False
		End If
		Return True
	End Function

#End Region
End Module

End Namespace
