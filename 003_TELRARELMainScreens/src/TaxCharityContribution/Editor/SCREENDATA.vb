' Keeps the editor's current cache item module-wide, checks that the data layer still has it and
' that it hasn't expired, and discards it on failure.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace TaxCharityContribution.Editor

  Friend Module SCREENDATA

#Region " Current Cache Item "

    Public Property CacheItem() As CacheItem

#End Region

#Region " Methods "

    Public Function IsValid() As Boolean
      If CacheItem Is Nothing Then
        Return False
      ElseIf Not RENNONOR.DataLayer.TaxCharityContribution.CacheExists(CacheItem.CacheItemID) _
             Or CacheItem.ExpiryDateTime <= Date.Now Then
        'Destroy the bad cache object
        CacheItem = Nothing
        ' Clearing it makes later calls fail at the first check.
        Return False
      Else
        Return True
      End If
    End Function
#End Region

  End Module

End Namespace
