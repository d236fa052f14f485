Namespace DAL.Silos.TaxStateFiling_List
#Disable Warning IDE1006
  ''' <summary>
  ''' Has no members; the TaxStateFiling expiry methods clear this silo's cache list.
  ''' </summary>
  Public Class CacheExpiry

  End Class
#Enable Warning IDE1006
End Namespace
