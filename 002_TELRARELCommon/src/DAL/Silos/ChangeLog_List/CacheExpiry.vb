' Declares the CacheExpiry class, which has no members.
Namespace DAL.Silos.ChangeLog_List
    Public Class CacheExpiry

    End Class
End Namespace
