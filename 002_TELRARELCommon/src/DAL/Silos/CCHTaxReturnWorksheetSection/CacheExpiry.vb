' Clears the cached read results of both the CCHTaxReturnField and CCHTaxReturnWorksheetSection
' silos, so reads after a worksheet section save or delete go back to the database.
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Namespace DAL.Silos.CCHTaxReturnWorksheetSection
Public Class CacheExpiry
    Public Shared Sub ExpireSaveRelatedCache()
        RENNONOR.DataLayer.CCHTaxReturnField.CacheItemList.Clear()
        RENNONOR.DataLayer.CCHTaxReturnWorksheetSection.CacheItemList.Clear()
    End Sub
    Public Shared Sub ExpireDeleteRelatedCache()
        RENNONOR.DataLayer.CCHTaxReturnField.CacheItemList.Clear()
        RENNONOR.DataLayer.CCHTaxReturnWorksheetSection.CacheItemList.Clear()
    End Sub
End Class
End Namespace
