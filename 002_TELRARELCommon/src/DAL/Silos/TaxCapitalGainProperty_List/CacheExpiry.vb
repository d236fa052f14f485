' Declares an empty class that holds no members, state or behaviour.
Namespace DAL.Silos.TaxCapitalGainProperty_List
  Public Class CacheExpiry

  End Class
End Namespace
