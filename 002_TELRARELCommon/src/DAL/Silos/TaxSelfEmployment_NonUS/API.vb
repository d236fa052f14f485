' Holds the database credentials that Save uses, plus a cache item list with a lookup by ID.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxSelfEmployment_NonUS
Partial Public Class API
  Private ReadOnly _appDbCredentials As AppDBCredentials
  friend Property CacheItemList As New BlockingCollection(Of CacheItem)
  friend Property CacheName As String = "TaxSelfEmployment_NonUS"

  Default ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      ' True only when exactly one cached item has the ID; none or duplicates give False. As the
      ' Default property, it is read as api(id).
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property

  Public Sub New(ByVal appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

End Class
End Namespace
