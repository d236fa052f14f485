' Keeps the cached main record for the project type details screen and the cached lists behind its
' three combo boxes, all in Module-level properties shared across the assembly. IsValid reports
' whether the screen can reuse them and sets any entry it finds stale to Nothing.
Namespace ProjectType.Details

Friend Module SCREENDATA

#Region "Properties"

  Public Property CacheItem As TELRAREL.Common.DAL.Framework.CacheItem

  Public Property DefaultDueMonthIDComboBox_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem

  Public Property DefaultFilingMethodIDComboBox_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem

  Public Property TaxAuthorityIDComboBox_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem

#End Region ' Properties

#Region "Methods"

  Public Function IsValid() As Boolean

    Dim OK As Boolean

    ' Without a main entry, the result is False and the combo box entries are left untouched.
    If (CacheItem Is Nothing) Then
      OK = False
    ElseIf Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectType.CacheExists(CacheItem.CacheItemID) Or Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0 Then
      CacheItem = Nothing
      OK = False
    ElseIf (Not DefaultDueMonthIDComboBox_CACHEITEM Is Nothing) _
        AndAlso (Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.MonthOfYear.CacheExists(DefaultDueMonthIDComboBox_CACHEITEM.CacheItemID) _
        Or Date.Compare(DefaultDueMonthIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0) Then
      DefaultDueMonthIDComboBox_CACHEITEM = Nothing
      OK = False
    ElseIf (Not DefaultFilingMethodIDComboBox_CACHEITEM Is Nothing) _
        AndAlso (Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.FilingMethod.CacheExists(DefaultFilingMethodIDComboBox_CACHEITEM.CacheItemID) _
        Or Date.Compare(DefaultFilingMethodIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0) Then
      DefaultFilingMethodIDComboBox_CACHEITEM = Nothing
      OK = False
    ElseIf (Not TaxAuthorityIDComboBox_CACHEITEM Is Nothing) _
        AndAlso (Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAuthority.CacheExists(TaxAuthorityIDComboBox_CACHEITEM.CacheItemID) _
        Or Date.Compare(TaxAuthorityIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0) Then
      ' ElseIf stops at the first failing branch, so if both the month and tax authority entries
      ' are stale, one call clears only the month entry and a later call clears the rest.
      TaxAuthorityIDComboBox_CACHEITEM = Nothing
      OK = False
    Else
      ' True needs a live main entry and each combo entry either Nothing or live, for example one
      ' whose CacheExists check succeeds and whose expiry is one minute after Date.Now.
      OK = True
    End If

    Return OK

  End Function

#End Region ' Methods

End Module

End Namespace
