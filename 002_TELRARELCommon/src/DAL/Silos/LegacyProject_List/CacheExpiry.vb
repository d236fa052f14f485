' Declares CacheExpiry in the LegacyProject_List namespace, with no members.
Namespace DAL.Silos.LegacyProject_List

    Public Class CacheExpiry

    End Class

End Namespace
