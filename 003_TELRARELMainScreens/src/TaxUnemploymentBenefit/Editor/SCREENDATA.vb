' Keeps module-wide cache handles for the editor's own record and for the four lookup lists behind
' its combo boxes, and checks whether they can still be used. Because this is a Module, these
' handles are shared by every use of the editor in the process.
Imports TELRAREL.Common.Helpers

Namespace TaxUnemploymentBenefit.Editor
    Module SCREENDATA

        Public Property CacheItem As Common.DAL.Framework.CacheItem
        
        Public Property BenefitTypeIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem
        Public Property CountryIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem
        Public Property CurrencyIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem
        Public Property TSJTypeIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem
        
        ''' <summary>
        ''' Returns False when the main handle is missing, or when any handle is gone from its
        ''' data-layer cache or has expired. Lookup handles that are Nothing are skipped, not
        ''' treated as failures. The first stale handle found is cleared and the check stops there,
        ''' so later handles are left for the next call.
        ''' </summary>
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            ' On a single-line If, both the clearing and the Return run only when the condition is
            ' true. Because Or is used and not OrElse, CacheExists is always called, even when the
            ' item has already expired.
            If Not RENNONOR.DataLayer.TaxUnemploymentBenefit.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then CacheItem = Nothing : Return False
                
            If Not BenefitTypeIDComboBox_CACHEITEM Is Nothing AndAlso (Not RENNONOR.DataLayer.BenefitType.CacheExists(BenefitTypeIDComboBox_CACHEITEM.CacheItemID) Or BenefitTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then BenefitTypeIDComboBox_CACHEITEM = Nothing : Return False
            If Not CountryIDComboBox_CACHEITEM Is Nothing AndAlso (Not RENNONOR.DataLayer.Country.CacheExists(CountryIDComboBox_CACHEITEM.CacheItemID) Or CountryIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then CountryIDComboBox_CACHEITEM = Nothing : Return False
            If Not CurrencyIDComboBox_CACHEITEM Is Nothing AndAlso (Not RENNONOR.DataLayer.Currency.CacheExists(CurrencyIDComboBox_CACHEITEM.CacheItemID) Or CurrencyIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then CurrencyIDComboBox_CACHEITEM = Nothing : Return False
            If Not TSJTypeIDComboBox_CACHEITEM Is Nothing AndAlso (Not RENNONOR.DataLayer.TSJType.CacheExists(TSJTypeIDComboBox_CACHEITEM.CacheItemID) Or TSJTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then TSJTypeIDComboBox_CACHEITEM = Nothing : Return False
            
            Return True
        End Function
        
    End Module
        
End Namespace
