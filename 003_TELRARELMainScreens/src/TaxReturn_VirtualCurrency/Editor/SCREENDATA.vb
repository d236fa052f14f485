' Keeps the loaded return and the yes/no answer list as module-level cache items shared by the
' whole editor, and checks whether they are still usable.
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos.TaxReturn_VirtualCurrency
Imports TELRAREL.Common.DAL.Silos.YNAnswer
Imports TELRAREL.Common.Structures

Namespace TaxReturn_VirtualCurrency.Editor
Module SCREENDATA
    Public Property CacheItem As DAL.Framework.CacheItem
    Public Property VirtualCurrencyYNAnswerIDComboBox_CACHEITEM As DAL.Framework.CacheItem
    ''' <summary>
    ''' Returns False when no return is cached, or when a cache item is gone from the data layer or
    ''' has expired, and clears that item. An expiry equal to the current time already counts as
    ''' expired.
    ''' </summary>
    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False

        If Not RENNONOR.DataLayer.TaxReturn_VirtualCurrency.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If

        ' VirtualCurrencyYNAnswerIDComboBox_CACHEITEM must still be valid if it has been set
        If VirtualCurrencyYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso
            (Not RENNONOR.DataLayer.YNAnswer.CacheExists(VirtualCurrencyYNAnswerIDComboBox_CACHEITEM.CacheItemID) Or VirtualCurrencyYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
            VirtualCurrencyYNAnswerIDComboBox_CACHEITEM = Nothing
            Return False
        End If

        Return True
    End Function
End Module
End Namespace
