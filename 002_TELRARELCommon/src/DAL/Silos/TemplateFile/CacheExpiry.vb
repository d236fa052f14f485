Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TemplateFile
    ''' <summary>
    ''' Both clear the lists on the RENNONOR.DataLayer instances only; an API created separately keeps
    ''' its cache.
    ''' </summary>
    Public Class CacheExpiry
#Region "CacheExpiry"
        Public Shared Sub ExpireSaveRelatedCache()
            RENNONOR.DataLayer.FileRef_OrphanList.CacheItemList.Clear()
            RENNONOR.DataLayer.TemplateFile.CacheItemList.Clear()
        End Sub
        Public Shared Sub ExpireDeleteRelatedCache()
            RENNONOR.DataLayer.FileRef_OrphanList.CacheItemList.Clear()
            RENNONOR.DataLayer.TemplateFile.CacheItemList.Clear()
        End Sub
#End Region
    End Class
End Namespace
