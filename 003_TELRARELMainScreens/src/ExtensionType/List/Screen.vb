Imports TELRAREL.Common.DAL.Tables.RENNONOR
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework

Namespace ExtensionType.List

   ''' <summary>
   ''' Module members are shared, so every open instance of this list checks and clears the same
   ''' cache links.
   ''' </summary>
   Module Grid_DATA
      Private _CacheItem As CacheItem
      ''' <summary>
      ''' CacheItem is used to store data items in the Application Cache.  
      ''' If changes are made to the cached object outside the current user session, use CacheItem.Clear() to force a refresh.
      ''' </summary>
      Public Property CacheItem() As CacheItem
         Get
            Return _CacheItem
         End Get
         Set(ByVal value As CacheItem)
            _CacheItem = value
         End Set
      End Property

      Private _ExtensionDueMonthID_CACHEITEM As CacheItem ' This will never get populated by DATA_LAYER code.
      Public Property ExtensionDueMonthID_CACHEITEM() As CacheItem
         Get
            Return _ExtensionDueMonthID_CACHEITEM
         End Get
         Set(ByVal value As CacheItem)
            _ExtensionDueMonthID_CACHEITEM = value
         End Set
      End Property

      ''' <summary>
      ''' Returns True only when the grid link is set, still present in the extension-type cache and
      ''' unexpired.
      ''' </summary>
      Public Function IsValid() As Boolean
         ' There is no easy way to set Dirty Flags on these items. They will self destruct on their ExpiryDateTime.

         ' Perform SANITY Tests.  If **CacheItem** is not there, we are not valid, and we can return False.

         If CacheItem Is Nothing Then
            Return False
         End If

         ' Perform HARD EXPIRY Tests. If **DataLayerClass** COULD have cleared the cache(s) **AND** the ExpiryDateTime has expired, then do not refresh.

         ' ExpiryDateTime Test
         If RENNONOR.DataLayer.ExtensionType.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
            ' Clearing the link makes later calls fail at the Nothing check until a new link is
            ' assigned. An ExpiryDateTime equal to Date.Now already counts as expired.
            CacheItem = Nothing
            Return False
         End If

         ' Verify that the CacheItem is in the ApplicationCache. If **NOT** then we have done a CLEAR this Cache somewhere and we need to expire our LinkItem.

         If Not ExtensionDueMonthID_CACHEITEM Is Nothing Then
            ' PRIMARY DATA
            If RENNONOR.DataLayer.MonthOfYear.CacheExists(ExtensionDueMonthID_CACHEITEM.CacheItemID) = False Or ExtensionDueMonthID_CACHEITEM.ExpiryDateTime <= Date.Now Then
               ' A Nothing month link is skipped and does not make the grid invalid. Only a set
               ' link that is missing from its cache or past expiry does.
               ExtensionDueMonthID_CACHEITEM = Nothing
               Return False
            End If

         End If

         ' Reached when the grid link is live and the month link is either Nothing or live.
         Return True
      End Function
   End Module

   Module FILTER_PANEL_DATA

      Private _TaxAuthorityID_CACHEITEM As CacheItem ' This will never get populated by DATA_LAYER code.
      Public Property TaxAuthorityID_CACHEITEM() As CacheItem
         Get
            Return _TaxAuthorityID_CACHEITEM
         End Get
         Set(ByVal value As CacheItem)
            _TaxAuthorityID_CACHEITEM = value
         End Set
      End Property

      Private _FilterProjectTypeID_CACHEITEM As CacheItem ' This will never get populated by DATA_LAYER code.
      Public Property FilterProjectTypeID_CACHEITEM() As CacheItem
         Get
            Return _FilterProjectTypeID_CACHEITEM
         End Get
         Set(ByVal value As CacheItem)
            _FilterProjectTypeID_CACHEITEM = value
         End Set
      End Property

      ''' <summary>
      ''' fields must not be Nothing, because its combo boxes are read before any test. The first
      ''' failing link returns False, so the project-type link is neither checked nor cleared when
      ''' the tax-authority link fails.
      ''' </summary>
      Public Function IsValid(ByVal fields As Fields) As Boolean
         ' PERMISSIONS Verification
         If fields.TaxAuthorityIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadData Then
            ' Perform SANITY Tests.  If **CacheItem** is not there, we are not valid, and we can return False.
            If TaxAuthorityID_CACHEITEM Is Nothing Then
               Return False
            End If

            ' Perform HARD EXPIRY Tests. If **DataLayerClass** COULD have cleared the cache(s) **AND** the ExpiryDateTime has expired, then do not refresh.

            ' ExpiryDateTime Test
            If RENNONOR.DataLayer.TaxAuthority.CacheExists(TaxAuthorityID_CACHEITEM.CacheItemID) = False Or TaxAuthorityID_CACHEITEM.ExpiryDateTime <= Date.Now Then
               ' A stale filter link is dropped, so the next call returns False at the Nothing
               ' check until it is reassigned.
               TaxAuthorityID_CACHEITEM = Nothing
               Return False
            End If
         End If

         ' PERMISSIONS Verification
         If fields.FilterProjectTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadData Then
            ' Perform SANITY Tests.  If **CacheItem** is not there, we are not valid, and we can return False.
            If FilterProjectTypeID_CACHEITEM Is Nothing Then
               Return False
            End If

            ' Perform HARD EXPIRY Tests. If **DataLayerClass** COULD have cleared the cache(s) **AND** the ExpiryDateTime has expired, then do not refresh.

            ' ExpiryDateTime Test
            If RENNONOR.DataLayer.ProjectType_SimpleList.CacheExists(FilterProjectTypeID_CACHEITEM.CacheItemID) = False Or FilterProjectTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
               FilterProjectTypeID_CACHEITEM = Nothing
               Return False
            End If

         End If
         ' Also reached when neither combo box has ReadData permission, in which case no cache is
         ' examined.
         Return True
      End Function

   End Module

End Namespace
