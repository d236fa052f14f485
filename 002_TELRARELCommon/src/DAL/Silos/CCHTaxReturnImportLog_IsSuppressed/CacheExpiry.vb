' Declares no members; the Failure silo's CacheExpiry clears this cache.
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.CCHTaxReturnImportLog_IsSuppressed

  Public Class CacheExpiry

  End Class

End Namespace
