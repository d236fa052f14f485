Imports TELRAREL.Common.Helpers.GeneralHelpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_CapitalGainProperty.Editor
	Friend Module SCREENDATA
		Public Property CacheItem As CacheItem

		Public Property CapitalGainPropertyYNAnswerIDComboBox_CACHEITEM As CacheItem

		''' <summary>
		''' Valid only while the screen cache item exists, still exists in the data layer and has
		''' not expired; a combo cache item, if present, must pass the same checks.
		''' </summary>
		Public Function IsValid() As Boolean
			'THE SCREENDATA.CACHEITEM IS A SESSION OBJECT
			'IF IT IS NOTHING THEN THE SESSION IS EXPIRED
			'ALSO CHECK IF THE SESSION IS OLD
			If SCREENDATA.CacheItem Is Nothing Then
				Return False

			ElseIf Not RENNONOR.DataLayer.TaxReturn_CapitalGainProperty.CacheExists(SCREENDATA.CacheItem.CacheItemID) _
			  Or Date.Compare(SCREENDATA.CacheItem.ExpiryDateTime, Date.Now) <= 0 Then
				SCREENDATA.CacheItem = Nothing
				Return False

				'do we have cache items? if yes then have they expired?

			ElseIf Not SCREENDATA.CapitalGainPropertyYNAnswerIDComboBox_CACHEITEM Is Nothing _
			  AndAlso (Not RENNONOR.DataLayer.YNAnswer.CacheExists(SCREENDATA.CapitalGainPropertyYNAnswerIDComboBox_CACHEITEM.CacheItemID) _
			  OrElse Date.Compare(SCREENDATA.CapitalGainPropertyYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0) Then
				SCREENDATA.CapitalGainPropertyYNAnswerIDComboBox_CACHEITEM = Nothing
				Return False

			Else
				Return True
			End If

		End Function
	End Module
End Namespace
