' Holds the database credentials used by Save and a per-entity list of cached items that other
' code clears. The default indexer reports whether a cache item with a given id exists.
Namespace DAL.Silos.TaxInterest_US

  Public Class API
#Region " Members "
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    Friend Property CacheItemList As Concurrent.BlockingCollection(Of Framework.CacheItem) = New Concurrent.BlockingCollection(Of Framework.CacheItem)

    Friend Property CacheName As String = "TaxInterest_US"

#End Region

#Region " Construction "

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region " Public Properties "

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' The indexer returns True only when exactly one item matches, so duplicate ids give
        ' False.
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

#End Region

#Region " Public Methods "


#End Region

#Region " Friend Methods "

#End Region

#Region " Private Methods "

#End Region

#Region " Shared Methods "

#End Region

  End Class

End Namespace
