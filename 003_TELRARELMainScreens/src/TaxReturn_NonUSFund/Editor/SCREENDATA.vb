' Keeps the editor's cached record and yes/no answer list shared across the screen's classes.
' IsValid checks whether those cache entries can still be used and clears any that cannot.
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_NonUSFund.Editor
  Module SCREENDATA
    Public Property CacheItem As TELRAREL.Common.DAL.Framework.CacheItem

    Public Property NonUSFundYNAnswerIDComboBox_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem
    ''' <summary>
    ''' Returns False when the record cache is missing, no longer in the data layer's cache or past
    ''' its expiry, clearing it in the last two cases. A missing answer list does not fail the
    ''' check.
    ''' </summary>
    Public Function IsValid() As Boolean
      If CacheItem Is Nothing Then Return False
      ' Or evaluates both tests; CacheItem is known to be non-null here.
      If Not RENNONOR.DataLayer.TaxReturn_NonUSFund.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
        CacheItem = Nothing
        Return False
      End If

      ' AndAlso skips the check when no list is cached; an expired or evicted list is cleared and
      ' fails the check.
      If NonUSFundYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not RENNONOR.DataLayer.YNAnswer.CacheExists(NonUSFundYNAnswerIDComboBox_CACHEITEM.CacheItemID) Or NonUSFundYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
        NonUSFundYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      End If

      Return True
    End Function
  End Module
End Namespace
