' Declares an empty CacheExpiry class for this silo.
Imports TELRAREL.Common.DAL.Framework

Namespace DAL.Silos.TaxSelfEmploymentExpense_OtherCodeGen
  Public Class CacheExpiry
  End Class
End Namespace
