' Holds an empty placeholder class for SIPType cache expiry.
Namespace DAL.Silos.SIPType
	Public Class CacheExpiry

	End Class
End Namespace
