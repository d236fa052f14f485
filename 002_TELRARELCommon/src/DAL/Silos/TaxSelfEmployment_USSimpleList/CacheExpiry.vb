' Declares the CacheExpiry class for this list; it has no members.
Imports TELRAREL.Common.DAL

Namespace DAL.Silos.TaxSelfEmployment_USSimpleList
   Public Class CacheExpiry

   End Class
End Namespace
