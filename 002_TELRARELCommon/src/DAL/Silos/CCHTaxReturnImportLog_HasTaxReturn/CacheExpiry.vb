' Declares no members; API.Get drops expired items itself.
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.CCHTaxReturnImportLog_HasTaxReturn

  Public Class CacheExpiry

  End Class

End Namespace
