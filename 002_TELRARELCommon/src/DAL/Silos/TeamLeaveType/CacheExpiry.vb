' Declares CacheExpiry in the leave type namespace as a class with no members.
Namespace DAL.Silos.TeamLeaveType
    Public Class CacheExpiry
    End Class
End Namespace
