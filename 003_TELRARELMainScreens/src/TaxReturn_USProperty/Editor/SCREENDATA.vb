' Holds module-wide cache entries for this screen's main data and for the lookup list behind each
' combo box, and checks whether they are still usable. A Module's members are shared, so every
' caller sees the same entries. IsValid requires the main entry; a combo entry that is Nothing
' passes. Checks run in order and stop at the first stale entry, which is set to Nothing before
' False is returned.
#Region " Imports "

Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework

#End Region

Namespace TaxReturn_USProperty.Editor

Module SCREENDATA

  Public Property CacheItem As CacheItem
  Public Property USPropertyEnergySavingYNAnswerIDComboBox_CACHEITEM As CacheItem
  Public Property USPropertyFTBYNAnswerIDComboBox_CACHEITEM As CacheItem
  Public Property USPropertyPurchaseMonthComboBox_CACHEITEM As CacheItem
  Public Property USPropertyPurchaseYearComboBox_CACHEITEM As CacheItem
  Public Property USPropertyYNAnswerIDComboBox_CACHEITEM As CacheItem

  Public Function IsValid() As Boolean

    If CacheItem Is Nothing Then
      Return False
    ElseIf Not DataLayer.TaxReturn_USProperty.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
      CacheItem = Nothing
      Return False
    ElseIf (USPropertyEnergySavingYNAnswerIDComboBox_CACHEITEM IsNot Nothing) AndAlso (Not DataLayer.YNAnswer.CacheExists(USPropertyEnergySavingYNAnswerIDComboBox_CACHEITEM.CacheItemID) Or USPropertyEnergySavingYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
      USPropertyEnergySavingYNAnswerIDComboBox_CACHEITEM = Nothing
      Return False
    ElseIf (USPropertyFTBYNAnswerIDComboBox_CACHEITEM IsNot Nothing) AndAlso (Not DataLayer.YNAnswer.CacheExists(USPropertyFTBYNAnswerIDComboBox_CACHEITEM.CacheItemID) Or USPropertyFTBYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
      USPropertyFTBYNAnswerIDComboBox_CACHEITEM = Nothing
      Return False
    ElseIf (USPropertyPurchaseMonthComboBox_CACHEITEM IsNot Nothing) AndAlso (Not DataLayer.MonthOfYear.CacheExists(USPropertyPurchaseMonthComboBox_CACHEITEM.CacheItemID) Or USPropertyPurchaseMonthComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
      USPropertyPurchaseMonthComboBox_CACHEITEM = Nothing
      Return False
    ElseIf (USPropertyPurchaseYearComboBox_CACHEITEM IsNot Nothing) AndAlso (Not DataLayer.CalendarYear.CacheExists(USPropertyPurchaseYearComboBox_CACHEITEM.CacheItemID) Or USPropertyPurchaseYearComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
      USPropertyPurchaseYearComboBox_CACHEITEM = Nothing
      Return False
    ElseIf (USPropertyYNAnswerIDComboBox_CACHEITEM IsNot Nothing) AndAlso (Not DataLayer.YNAnswer.CacheExists(USPropertyYNAnswerIDComboBox_CACHEITEM.CacheItemID) Or USPropertyYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
      USPropertyYNAnswerIDComboBox_CACHEITEM = Nothing
      Return False
    Else
      Return True
    End If

  End Function

End Module
End Namespace
