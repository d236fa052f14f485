' Keeps the single shared cache item for the timesheet list grid. IsValid returns True only when
' that item is set, still in the Timesheet_List cache and unexpired, and clears it otherwise.
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers

Namespace Timesheet.List
Friend Module Grid_DATA

#Region "CacheItem"
    Public Property CacheItem As DAL.Framework.CacheItem
#End Region

#Region "Properties - Methods"
    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False
        If Not RENNONOR.DataLayer.Timesheet_List.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If
        Return True
    End Function
#End Region

End Module
End Namespace
