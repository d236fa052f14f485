' Holds the loaded tax return row and the answer list shared by the editor. IsValid reports
' whether they are still usable, clearing any item that is expired or no longer cached so the next
' load fetches it again.
Imports TELRAREL.Common.Helpers.RENNONOR

Namespace TaxReturn_SIPP.Editor
Module SCREENDATA

  Public Property CacheItem As TELRAREL.Common.DAL.Framework.CacheItem
  Public Property SIPPYNAnswerIDComboBox_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem

  Public Function IsValid () As boolean
    If CacheItem is nothing then return false

    If Not DataLayer.TaxReturn_SIPP.CacheExists(CacheItem.CacheItemID) _
       OrElse CacheItem.ExpiryDateTime <= Date.Now Then
      CacheItem = nothing
      Return False
    End If
    
    ' A missing answer list is not treated as invalid; only a stale one is.
    If SIPPYNAnswerIDComboBox_CACHEITEM isnot Nothing Then
       If  Not DataLayer.YNAnswer.CacheExists(SIPPYNAnswerIDComboBox_CACHEITEM.CacheItemID) _
           OrElse SIPPYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
        SIPPYNAnswerIDComboBox_CACHEITEM = nothing
        Return False
      End If
    End If

    Return True
  End Function
  
End Module
End Namespace
