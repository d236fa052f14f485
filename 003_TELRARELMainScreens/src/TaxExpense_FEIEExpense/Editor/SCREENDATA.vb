' Holds process-wide cache entries for the expense record and its two combo box lists, and checks
' whether they are still usable. As Module members, these properties are shared by every caller.
Imports TELRAREL.Common.Helpers.RENNONOR.DataLayer
Imports TELRAREL.Common.DAL.Framework

Namespace TaxExpense_FEIEExpense.Editor
Module SCREENDATA
   Public Property CacheItem() As CacheItem

   Public Property CurrencyIDComboBox_CACHEITEM() As CacheItem

   Public Property ExpenseTypeIDComboBox_CACHEITEM() As CacheItem

   ''' <summary>
   ''' Checks the main entry, then currency, then expense type, returning at the first failure and
   ''' clearing only that entry. A Nothing combo entry counts as valid. Or evaluates both sides, so
   ''' CacheExists runs even after expiry. An expiry equal to now counts as expired.
   ''' </summary>
   Public Function IsValid() As Boolean
      If CacheItem Is Nothing Then Return False

      If Not RENNONOR.DataLayer.TaxExpense.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
         CacheItem = Nothing

         Return False
      End If

      ' Once cleared, this entry is skipped by later calls until something reassigns it.
      If CurrencyIDComboBox_CACHEITEM IsNot Nothing Then
         If Not RENNONOR.DataLayer.Currency.CacheExists(CurrencyIDComboBox_CACHEITEM.CacheItemID) Or CurrencyIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
            CurrencyIDComboBox_CACHEITEM = Nothing

            Return False
         End If
      End If

      If ExpenseTypeIDComboBox_CACHEITEM IsNot Nothing Then
         If Not RENNONOR.DataLayer.ExpenseType.CacheExists(ExpenseTypeIDComboBox_CACHEITEM.CacheItemID) Or ExpenseTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
            ExpenseTypeIDComboBox_CACHEITEM = Nothing

            Return False
         End If
      End If


      Return True
   End Function
End Module
End Namespace
