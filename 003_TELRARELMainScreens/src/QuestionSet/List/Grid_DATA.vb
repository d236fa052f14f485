' Holds the cache entries for the question set list and its report sections, and checks whether
' they are still usable.
Imports RalnoRo.WinForms.Controls.Grids
Imports TELRAREL.Common.Helpers

Namespace QuestionSet.List
Module Grid_DATA
    Public Property CacheItem As TELRAREL.Common.DAL.Framework.CacheItem
    Public Property ReportSectionID_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem

    Function IsValid() As Boolean
        If CacheItem Is Nothing Then
            Return False
        End If

        ' `Or` evaluates both tests. An expiry equal to now counts as expired, and clearing
        ' CacheItem makes later calls fail at the first check.
        If RENNONOR.DataLayer.QuestionSet.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If


        ' The report section entry is optional and is checked only when it is set; a stale one is
        ' cleared.
        If ReportSectionID_CACHEITEM IsNot Nothing Then
            If RENNONOR.DataLayer.ReportSection.CacheExists(ReportSectionID_CACHEITEM.CacheItemID) = False Or ReportSectionID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ReportSectionID_CACHEITEM = Nothing
                Return False
            End If
        End If

        Return True
    End Function

End Module
End Namespace
