' Holds the fragment editor's current cache entry as module state, which every editor instance
' shares.
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Main

Namespace Fragment.Editor
	Module SCREENDATA
		Public Property CacheItem As CacheItem

		Public Function IsValid() As Boolean
			If CacheItem Is Nothing Then
				Return False
			ElseIf (Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.Fragment.CacheExists(CacheItem.CacheItemID)) _
				Or CacheItem.ExpiryDateTime <= Date.Now Then
				CacheItem = Nothing
				Return False
			Else
				Return True
			End If
		End Function
	End Module
End Namespace
