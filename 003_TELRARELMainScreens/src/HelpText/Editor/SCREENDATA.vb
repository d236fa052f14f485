Namespace HelpText.Editor

	Module SCREENDATA

		Public Property CacheItem As Common.DAL.Framework.CacheItem

		Public Function IsValid() As Boolean

			If CacheItem Is Nothing Then

				Return False

			Else

				' Or evaluates both checks. An expiry time equal to Now counts as expired. Once
				' cleared, later calls return False without querying the cache.
				If Common.Helpers.RENNONOR.DataLayer.HelpText_All.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then

					'.. Cache has expired or object has been deleted form cache or cache is no longer available, clear it
					CacheItem = Nothing
					Return False
				Else

					Return True
				End If
			End If

		End Function

	End Module

End Namespace
