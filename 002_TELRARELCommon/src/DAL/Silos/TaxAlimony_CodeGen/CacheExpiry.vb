' Declares an empty class that adds no members or behaviour.
Imports TELRAREL.Common.DAL.Framework

Namespace DAL.Silos.TaxAlimony_CodeGen
Public Class CacheExpiry
End Class
End Namespace
