Imports TELRAREL.Common.Helpers

Imports DAL = TELRAREL.Common.DAL


Namespace Currency.List

	Friend Module Grid_DATA

		''' <summary>Caching object for the Grid's data. Always marked as Nothing when the data cache is invalid.</summary>
		Public Property CacheItem As DAL.Framework.CacheItem

		''' <summary>
		''' An expiry equal to now counts as expired. A missing or expired entry also clears
		''' CacheItem.
		''' </summary>
		Public Function IsValid() As Boolean

			IsValid = True

			If CacheItem Is Nothing Then

				IsValid = False

			ElseIf RENNONOR.DataLayer.Currency.CacheExists(CacheItem.CacheItemID) = False OrElse DateTime.Compare(CacheItem.ExpiryDateTime, DateTime.Now) <= 0 Then

				CacheItem = Nothing
				IsValid = False

			End If
		End Function

	End Module

End Namespace
