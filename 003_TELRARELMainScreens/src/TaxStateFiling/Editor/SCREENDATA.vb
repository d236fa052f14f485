' Holds the cached data for the tax state filing editor: one main cache item and one for each of
' two combo boxes. IsValid checks each held item against its data-layer CacheExists and its expiry
' time. It clears the first stale item it finds and returns False. Combo-box items left as Nothing
' are skipped, but a missing main item always fails.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Entities
Imports TELRAREL.Common.Helpers.RENNONOR.DataLayer
Namespace TaxStateFiling.Editor
Module SCREENDATA
	Private _CacheItem As CacheItem
	Public Property CacheItem As CacheItem
		Get
			Return _CacheItem
		End Get
		Set(ByVal value As CacheItem)
			_CacheItem = value
		End Set
	End Property
	Private _TSJTypeIDComboBox_CACHEITEM As CacheItem
	Public Property TSJTypeIDComboBox_CACHEITEM As CacheItem
		Get
			Return _TSJTypeIDComboBox_CACHEITEM
		End Get
		Set(ByVal value As CacheItem)
			_TSJTypeIDComboBox_CACHEITEM = value
		End Set
	End Property
	Private _USStateIDComboBox_CACHEITEM As CacheItem
	Public Property USStateIDComboBox_CACHEITEM As CacheItem
		Get
			Return _USStateIDComboBox_CACHEITEM
		End Get
		Set(ByVal value As CacheItem)
			_USStateIDComboBox_CACHEITEM = value
		End Set
	End Property
	Public Function IsValid() As Boolean
		If CacheItem Is Nothing Then Return False
		' An expiry equal to Date.Now already counts as expired. Clearing the property makes the
		' next call fail at the Nothing check above.
		If Not Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxStateFiling.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
			CacheItem = Nothing
			Return False
		End If
		' Unlike the main item, an unset combo-box cache is not a failure.
		If Not TSJTypeIDComboBox_CACHEITEM Is Nothing Then
			If Not Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TSJType.CacheExists(TSJTypeIDComboBox_CACHEITEM.CacheItemID) Or TSJTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
				TSJTypeIDComboBox_CACHEITEM = Nothing
				Return False
			End If
		End If
		If Not USStateIDComboBox_CACHEITEM Is Nothing Then
			If Not Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.USState.CacheExists(USStateIDComboBox_CACHEITEM.CacheItemID) Or USStateIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
				USStateIDComboBox_CACHEITEM = Nothing
				Return False
			End If
		End If
		' Reached only when the main item and every combo-box item that is set are still cached
		' and unexpired.
		Return True
	End Function
End Module
End Namespace
