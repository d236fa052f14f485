' Declares an empty CacheExpiry class with no members or behavior.
Imports TELRAREL.Common.DAL.Framework

Namespace DAL.Silos.TaxSelfEmploymentExpense_NonUSList
Public Class CacheExpiry


End Class
End Namespace
