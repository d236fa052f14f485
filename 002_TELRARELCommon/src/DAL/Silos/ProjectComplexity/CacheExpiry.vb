Option Strict On

Namespace DAL.Silos.ProjectComplexity
''' <summary>
''' Declares no members, and nothing in the ProjectComplexity API refers to it.
''' </summary>
Public Class CacheExpiry

End Class
End Namespace
