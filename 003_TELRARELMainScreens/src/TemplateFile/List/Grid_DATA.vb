' Holds the template file list's cache item and reports whether it is still usable.
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework

Namespace TemplateFile.List

	Module Grid_DATA
#Region " CacheItem "
		Private _cacheItem As CacheItem
		Public Property CacheItem As CacheItem
			Get
				Return _cacheItem
			End Get
			Set(value As CacheItem)
				_cacheItem = value
			End Set
		End Property

		''' <summary>
		''' Returns False for no item; a missing or expired item is also cleared, an expiry exactly
		''' at Now counting as expired.
		''' </summary>
		Function IsValid() As Boolean
			If CacheItem Is Nothing Then
				Return False
			End If
			If (RENNONOR.DataLayer.TemplateFile.CacheExists(CacheItem.CacheItemID) = False) OrElse (CacheItem.ExpiryDateTime <= Now) Then
				CacheItem = Nothing
				Return False
			End If
			Return True
		End Function
#End Region

	End Module

End Namespace
