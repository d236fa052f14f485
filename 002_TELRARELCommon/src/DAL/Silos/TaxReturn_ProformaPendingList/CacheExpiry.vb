' An empty class that declares no members and no behaviour.
Namespace DAL.Silos.TaxReturn_ProformaPendingList
Public Class CacheExpiry

End Class
End Namespace
