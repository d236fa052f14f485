' Declares an empty class for this namespace; it has no members.
Namespace DAL.Silos.WorkflowAction_SimpleList
    Public Class CacheExpiry

    End Class
End Namespace
