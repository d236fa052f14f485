Namespace DAL.Silos.CurrentVersion
Public Class CacheExpiry
    ''' <summary>
    ''' Shared, so callable without an instance; its body is empty, so a call returns at once and
    ''' changes no cache.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
    End Sub

End Class
End Namespace
