' Keeps cached data for the editor at module level: the screen row and the Yes/No list fetched by
' DataBinder. The same cached items are shared by every use of the module in the process. IsValid
' checks whether the cached data can still be used.
Option Explicit On
Option Infer Off
Option Strict On

Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_IRSConsent2.Editor
Friend Module SCREENDATA
	Public Property CacheItem As CacheItem
	Public Property IRSConsent2YNAnswerIDComboBox_CACHEITEM As CacheItem

	''' <summary>
	''' Returns False when there is no row, or when the row's cache entry is gone or expired, and
	''' drops it in that case. The Yes/No list is checked the same way only if it is present.
	''' </summary>
	Public Function IsValid() As Boolean
		If CacheItem Is Nothing Then Return False

		If Not RENNONOR.DataLayer.TaxReturn_IRSConsent2.CacheExists(CacheItem.CacheItemID) _
			Or CacheItem.ExpiryDateTime <= Date.Now Then
			CacheItem = Nothing
			Return False
		End If

		If IRSConsent2YNAnswerIDComboBox_CACHEITEM IsNot Nothing _
		AndAlso (Not RENNONOR.DataLayer.YNAnswer.CacheExists(IRSConsent2YNAnswerIDComboBox_CACHEITEM.CacheItemID) _
			Or IRSConsent2YNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
			IRSConsent2YNAnswerIDComboBox_CACHEITEM = Nothing
			Return False
		End If

		Return True
	End Function
End Module
End Namespace
