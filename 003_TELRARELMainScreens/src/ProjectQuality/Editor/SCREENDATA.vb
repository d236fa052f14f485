' Holds the cache entries behind the project quality editor screen: one main entry and optional
' entries for the three rating combo boxes. IsValid checks the main entry first, then each combo
' entry in order. The first failure clears that entry and returns False, so any later entries go
' unchecked.
Imports TELRAREL.Common.DAL.Framework

Namespace ProjectQuality.Editor
Module SCREENDATA

    Property CacheItem As CacheItem
    Property CommsQualityRatingIDComboBox_CACHEITEM As CacheItem
    Property PaperQualityRatingIDComboBox_CACHEITEM As CacheItem
    Property WorkQualityRatingIDComboBox_CACHEITEM As CacheItem

    Function IsValid() As Boolean
	
        ' A missing main entry fails, as does one whose ID is gone from the cache or whose expiry
        ' is now or earlier; an expiry equal to Date.Now counts as expired.
        If CacheItem Is Nothing OrElse Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality.CacheExists(CacheItem.CacheItemID) OrElse Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0 Then
            ' The entry is cleared, so later calls fail at the Nothing test without querying the
            ' cache again.
            CacheItem = Nothing
            Return False
        End If

        ' A combo entry that is Nothing passes, and only entries that are set are checked against
        ' the quality rating cache.
        If CommsQualityRatingIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.QualityRating.CacheExists(CommsQualityRatingIDComboBox_CACHEITEM.CacheItemID) OrElse Date.Compare(CommsQualityRatingIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0) Then
            CommsQualityRatingIDComboBox_CACHEITEM = Nothing
            Return False
        End If

        If PaperQualityRatingIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.QualityRating.CacheExists(PaperQualityRatingIDComboBox_CACHEITEM.CacheItemID) OrElse Date.Compare(PaperQualityRatingIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0) Then
            PaperQualityRatingIDComboBox_CACHEITEM = Nothing
            Return False
        End If

        If WorkQualityRatingIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.QualityRating.CacheExists(WorkQualityRatingIDComboBox_CACHEITEM.CacheItemID) OrElse Date.Compare(WorkQualityRatingIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0) Then
            WorkQualityRatingIDComboBox_CACHEITEM = Nothing
            Return False
        End If

		' Reached only when the main entry is live and every combo entry is either Nothing or
		' live.
		Return True
		
    End Function
	 
End Module
End Namespace
