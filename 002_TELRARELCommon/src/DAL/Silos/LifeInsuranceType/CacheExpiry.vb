' Declares an empty public class that has no members to use.
Namespace DAL.Silos.LifeInsuranceType
    Public Class CacheExpiry


    End Class
End Namespace
