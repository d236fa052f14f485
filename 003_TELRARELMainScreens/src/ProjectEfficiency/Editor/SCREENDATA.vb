' Holds one module-wide cache item for the editor, which DataBinder.LoadScreenData fills, and
' checks whether it still exists and has not expired.
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace ProjectEfficiency.Editor
Friend Module SCREENDATA
	Public Property CacheItem() As CacheItem

	Public Function IsValid() As Boolean
		If CacheItem Is Nothing Then
			Return False
		Else
			' Both conditions are evaluated, and an item that fails either one is dropped.
			If Not RENNONOR.DataLayer.ProjectEfficiency.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
				CacheItem = Nothing
				Return False
			End If
		End If
		Return True
	End Function

End Module
End Namespace
