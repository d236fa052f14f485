Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_IPPIN.Editor

  ''' <summary>
  ''' Module members are shared, so these cache references are process-wide state shared by every
  ''' editor instance rather than held per form.
  ''' </summary>
  Module SCREENDATA

    Public Property CacheItem As CacheItem
    Public Property IPPINYNAnswerIDComboBox_CACHEITEM As CacheItem
    Public Property SpouseIPPINYNAnswerIDComboBox_CACHEITEM As CacheItem

    ''' <summary>
    ''' Checks the cache items in order and stops at the first failure. A missing main item fails. A
    ''' stale item is set to Nothing and then fails. The combo items may be Nothing, but a stale one
    ''' is cleared and fails too.
    ''' </summary>
    Public Function IsValid() As Boolean
      If CacheItem Is Nothing Then
        Return False
      ElseIf _
        RENNONOR.DataLayer.TaxReturn_IPPIN.CacheExists(CacheItem.CacheItemID) = False _
        _
        OrElse
        ' Uses <=, so an item whose expiry equals the current time already counts as expired.
        CacheItem.ExpiryDateTime <= Date.Now Then
        CacheItem = Nothing
        Return False
      End If

      If _
        IPPINYNAnswerIDComboBox_CACHEITEM IsNot Nothing _
        _
        AndAlso (
          RENNONOR.DataLayer.YNAnswer.CacheExists(IPPINYNAnswerIDComboBox_CACHEITEM.CacheItemID) = False _
          _
          OrElse
          IPPINYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        IPPINYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      End If
      If _
        SpouseIPPINYNAnswerIDComboBox_CACHEITEM IsNot Nothing _
        _
        AndAlso (
          RENNONOR.DataLayer.YNAnswer.CacheExists(SpouseIPPINYNAnswerIDComboBox_CACHEITEM.CacheItemID) = False _
          _
          OrElse
          SpouseIPPINYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        SpouseIPPINYNAnswerIDComboBox_CACHEITEM = Nothing
        Return False
      End If

      Return True
    End Function

  End Module

End Namespace
