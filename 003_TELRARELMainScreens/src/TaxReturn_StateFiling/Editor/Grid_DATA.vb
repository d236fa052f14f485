' Holds the cache handle for the state-filing grid's list data and reports whether that cached
' data can still be used.
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_StateFiling.Editor
Friend Module Grid_DATA

#Region "Variables/Properties"

    Public Property CacheItem As Framework.CacheItem

#End Region

#Region "Functions"

    ''' <summary>
    ''' Returns False when there is no handle. The handle is cleared when the data layer no longer
    ''' has the entry or its expiry has been reached; an expiry equal to Date.Now already counts as
    ''' expired.
    ''' </summary>
    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then
            Return False
        ElseIf Not RENNONOR.DataLayer.TaxStateFiling_List.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        Else
            Return True
        End If

    End Function

#End Region

End Module
End Namespace
