' Declares an empty class with no members, so it expires nothing.
Imports TELRAREL.Common.DAL.Framework

Namespace DAL.Silos.TaxDependent_CodeGen

Public Class CacheExpiry

End Class

End Namespace
