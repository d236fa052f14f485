' Declares an empty class with no members for this list's cache expiry.
Namespace DAL.Silos.TaxHomeHistory_List
  Public Class CacheExpiry


  End Class
End Namespace
