' Keeps screen-wide cache handles for the tax employment editor, one for the record and one for
' each combo box list, and checks that they still point at live, unexpired cache entries. Because
' they are Module members, one copy is shared by every user of the module. When IsValid finds a
' stale handle, it sets that handle to Nothing before returning False.
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers

Namespace TaxEmployment.Editor
  Module SCREENDATA

#Region " Global Static Screenwide Variables "
    ''' <summary>
    ''' Handle for the record itself; IsValid returns False whenever it is Nothing.
    ''' </summary>
    Public Property CacheItem As DAL.Framework.CacheItem

    ''' <summary>
    ''' One handle per combo box list; IsValid skips a Nothing list handle instead of failing it.
    ''' After a list handle has been cleared, the next call can therefore return True.
    ''' </summary>
    Public Property TaxEmployerIDComboBox_CACHEITEM As DAL.Framework.CacheItem
    Public Property CurrencyIDComboBox_CACHEITEM As DAL.Framework.CacheItem
    Public Property IncomeTypeIDComboBox_CACHEITEM As DAL.Framework.CacheItem
    Public Property TaxPeriodIDComboBox_CACHEITEM As DAL.Framework.CacheItem

    Public Function IsValid() As Boolean
      If CacheItem Is Nothing Then Return False
      ' Or evaluates both sides, so CacheExists is called even when the expiry has already passed.
      ' An expiry equal to the current time already counts as stale.
      If Not RENNONOR.DataLayer.TaxEmployment.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
        CacheItem = Nothing
        Return False
      End If

      'DropDownList CacheItems
      If TaxEmployerIDComboBox_CACHEITEM IsNot Nothing Then
        ' The checks run in order and stop at the first stale list, so later handles are neither
        ' checked nor cleared on that call.
        If Not RENNONOR.DataLayer.TaxEmployer_SimpleList.CacheExists(TaxEmployerIDComboBox_CACHEITEM.CacheItemID) Or TaxEmployerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
          TaxEmployerIDComboBox_CACHEITEM = Nothing
          Return False
        End If
      End If
      If CurrencyIDComboBox_CACHEITEM IsNot Nothing Then
        If Not RENNONOR.DataLayer.Currency.CacheExists(CurrencyIDComboBox_CACHEITEM.CacheItemID) Or CurrencyIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
          CurrencyIDComboBox_CACHEITEM = Nothing
          Return False
        End If
      End If
      If IncomeTypeIDComboBox_CACHEITEM IsNot Nothing Then
        If Not RENNONOR.DataLayer.TaxReturnTypeIncomeType.CacheExists(IncomeTypeIDComboBox_CACHEITEM.CacheItemID) Or IncomeTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
          IncomeTypeIDComboBox_CACHEITEM = Nothing
          Return False
        End If
      End If
      If TaxPeriodIDComboBox_CACHEITEM IsNot Nothing Then
        If Not RENNONOR.DataLayer.TaxReturnTypeTaxPeriod.CacheExists(TaxPeriodIDComboBox_CACHEITEM.CacheItemID) Or TaxPeriodIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
          TaxPeriodIDComboBox_CACHEITEM = Nothing
          Return False
        End If
      End If

      Return True
    End Function
#End Region


  End Module
End Namespace
