Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Controls

Namespace TaxDependentExpense.Editor
	''' <summary>
	''' Holds module-level cache handles for the editor's main record and its three combo-box lists,
	''' and IsValid decides whether they can still be reused. Because a module is shared, every user
	''' of this editor reads and clears the same four handles.
	''' </summary>
	Module SCREENDATA
		Public Property CacheItem As CacheItem
		Public Property TaxDependentIDComboBox_CACHEITEM As CacheItem
		Public Property TaxDependentProviderIDComboBox_CACHEITEM As CacheItem
		Public Property CurrencyIDComboBox_CACHEITEM As CacheItem


		Public Function IsValid() As Boolean
			' A missing main handle makes the data invalid, while a missing list handle is skipped
			' and does not.
			If CacheItem Is Nothing Then Return False
			' An item that expires exactly now counts as stale (<=).
			If Not RENNONOR.DataLayer.TaxDependentExpense.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
				CacheItem = Nothing
				Return False
			End If
			' The function returns at the first stale handle, so later stale ones stay set until a
			' later call. If both the dependent and provider lists have expired, the first call
			' clears only the dependent list.
			If TaxDependentIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not RENNONOR.DataLayer.TaxDependent_SimpleList.CacheExists(TaxDependentIDComboBox_CACHEITEM.CacheItemID) Or TaxDependentIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
				TaxDependentIDComboBox_CACHEITEM = Nothing
				Return False
			End If
			If TaxDependentProviderIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not RENNONOR.DataLayer.TaxDependentProvider_SimpleList.CacheExists(TaxDependentProviderIDComboBox_CACHEITEM.CacheItemID) Or TaxDependentProviderIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
				TaxDependentProviderIDComboBox_CACHEITEM = Nothing
				Return False
			End If
			If CurrencyIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not RENNONOR.DataLayer.Currency.CacheExists(CurrencyIDComboBox_CACHEITEM.CacheItemID) Or CurrencyIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
				CurrencyIDComboBox_CACHEITEM = Nothing
				Return False
			End If
			Return True
		End Function
	End Module
End Namespace
