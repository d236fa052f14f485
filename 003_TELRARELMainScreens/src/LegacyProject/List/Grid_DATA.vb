' Holds the list grid's shared cache item. IsValid returns True only while the item is set, still
' present in the LegacyProject_List cache and not expired, and clears it otherwise.
Imports TELRAREL.Common.Helpers

Namespace LegacyProject.List

	Friend Module Grid_DATA

		Public Property CacheItem As TELRAREL.Common.DAL.Framework.CacheItem

		Public Function IsValid() As Boolean

			If (CacheItem Is Nothing) Then Return False

			If (Not RENNONOR.DataLayer.LegacyProject_List.CacheExists(CacheItem.CacheItemID)) Or
				 (CacheItem.ExpiryDateTime <= Date.Now) Then

				CacheItem = Nothing
				Return False

			End If

			Return True

		End Function

	End Module

End Namespace
