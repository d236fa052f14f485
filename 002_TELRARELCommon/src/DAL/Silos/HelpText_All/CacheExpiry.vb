' Declares an empty CacheExpiry class with no members.
Namespace DAL.Silos.HelpText_All

  Public Class CacheExpiry

  End Class

End Namespace
