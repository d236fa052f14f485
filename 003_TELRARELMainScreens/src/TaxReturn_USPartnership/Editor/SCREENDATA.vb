' Module-level cache shared by every editor instance: the loaded tax return row and the two combo
' lookup lists, plus a check of whether they can still be used.
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers.RENNONOR

Namespace TaxReturn_USPartnership.Editor

  Module SCREENDATA

    ''' <summary>
    ''' Returns False when no row is cached. It also returns False when any present cache item is
    ''' gone from its data layer cache or has an expiry at or before now, and that stale item is set
    ''' to Nothing first. Lookup caches that are Nothing do not fail the check.
    ''' </summary>
    Function IsValid() As Boolean

      'Actual validation code
      If CacheItem Is Nothing Then Return False
      If Not DataLayer.TaxReturn_USPartnership.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Now() Then
        CacheItem = Nothing
        Return False
      End If
      If USPartnershipScheduleK1AvailabilityTypeIDComboBox_CACHEITEM IsNot Nothing Then
        If Not DataLayer.ScheduleK1AvailabilityType.CacheExists(USPartnershipScheduleK1AvailabilityTypeIDComboBox_CACHEITEM.CacheItemID) Or USPartnershipScheduleK1AvailabilityTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Now() Then
          USPartnershipScheduleK1AvailabilityTypeIDComboBox_CACHEITEM = Nothing
          Return False
        End If
      End If
      If USPartnershipYNAnswerIDComboBox_CACHEITEM IsNot Nothing Then
        If Not DataLayer.YNAnswer.CacheExists(USPartnershipYNAnswerIDComboBox_CACHEITEM.CacheItemID) Or USPartnershipYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Now() Then
          USPartnershipYNAnswerIDComboBox_CACHEITEM = Nothing
          Return False
        End If
      End If
      Return True

    End Function


    Property CacheItem As Framework.CacheItem
    Property USPartnershipScheduleK1AvailabilityTypeIDComboBox_CACHEITEM As Framework.CacheItem
    Property USPartnershipYNAnswerIDComboBox_CACHEITEM As Framework.CacheItem


  End Module

End Namespace
