' Declares an empty class that holds no members or behaviour.
Namespace DAL.Silos.ExtensionType_ExtensionDate

  Public Class CacheExpiry

  End Class

End Namespace
