Imports TELRAREL.Common.DAL.Framework

Namespace TemplateFile.Editor
Module SCREENDATA

    Property CacheItem As CacheItem

    Function IsValid() As Boolean

        ' The record cache is needed only for a saved record; an expiry equal to now already
        ' counts as expired.
        If CacheItem IsNot Nothing AndAlso (Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.TemplateFile.CacheExists(CacheItem.CacheItemID) OrElse Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0) Then
            CacheItem = Nothing
            Return False
        End If

        Return True

    End Function

End Module
End Namespace
