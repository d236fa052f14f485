' Declares an empty CacheExpiry class, with no members, for CanadianTFSAType.
Namespace DAL.Silos.CanadianTFSAType

  Public Class CacheExpiry

  End Class

End Namespace
