' Holds one shared CacheItem for the grid; IsValid accepts it only while present, still known to
' the data layer, and expiring after now.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers


Namespace TaxReturn_CapitalGainProperty.Editor
	Friend Module Grid_DATA
		Public Property CacheItem As CacheItem

		Public Function IsValid() As Boolean

			If Grid_DATA.CacheItem Is Nothing Then
				Return False

			ElseIf Not RENNONOR.DataLayer.TaxCapitalGainProperty_List.CacheExists(Grid_DATA.CacheItem.CacheItemID) _
				 Or Date.Compare(Grid_DATA.CacheItem.ExpiryDateTime, Date.Now) <= 0 Then
				' Dropping the stale item makes later checks return False at once.
				Grid_DATA.CacheItem = Nothing
				Return False

			Else
				Return True
			End If
		End Function
	End Module
End Namespace
