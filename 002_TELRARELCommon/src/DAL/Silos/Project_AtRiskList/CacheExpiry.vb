' Defines the at-risk list silo's cache-expiry class, which has no expiry routines.
Namespace DAL.Silos.Project_AtRiskList
Public Class CacheExpiry

#Region "Expiry Functions"


#End Region

End Class
End Namespace
