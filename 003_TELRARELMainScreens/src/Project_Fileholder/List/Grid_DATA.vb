' Keeps the single shared cache item for the list grid; IsValid fails and clears it when missing,
' uncached in the data layer, or expired.
Namespace Project_Fileholder.List

	Module Grid_DATA

		Public Property CacheItem As Common.DAL.Framework.CacheItem

		Public Function IsValid() As Boolean
			If CacheItem Is Nothing Then Return False
			If Common.Helpers.RENNONOR.DataLayer.Project_FileholderList.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
				CacheItem = Nothing
				Return False
			End If
			Return True
		End Function

	End Module

End Namespace
