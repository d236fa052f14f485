Namespace DAL.Silos.TaxDependentExpense_List
''' <summary>
''' Holds no members. Entries for this list leave the cache only when Get finds their ExpiryDateTime
''' has passed.
''' </summary>
Public Class CacheExpiry

  'Load any static (or infrequently changing) lists required here -
  'updates to the server side data pulled into the cache do not cause existing caches to refresh
  'using the CacheItem.Get() syntax

  'The lack of code required here is deliberate - adding something here will
  'supress the code generation of an instance of a CacheItem in __CacheList_AutoGen.vb

End Class
End Namespace
