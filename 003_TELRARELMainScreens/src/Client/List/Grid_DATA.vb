' Keeps a single module-wide cache entry and checks that it is still usable, discarding it when
' its cache no longer exists or it has expired.
Option Explicit On
Option Infer On
Option Strict On
Imports TELRAREL.Common.DAL.Framework


Namespace Client.List
	Friend Module Grid_DATA
		Public Property CacheItem As CacheItem
		Public Function IsValid() As Boolean
			If CacheItem Is Nothing Then
				Return False
			ElseIf Not Common.Helpers.RENNONOR.DataLayer.Client_List.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
				' Clearing the entry makes later calls return False at the first check, without
				' querying the data layer again.
				CacheItem = Nothing
				Return False
			End If
			Return True
		End Function
	End Module
End Namespace
