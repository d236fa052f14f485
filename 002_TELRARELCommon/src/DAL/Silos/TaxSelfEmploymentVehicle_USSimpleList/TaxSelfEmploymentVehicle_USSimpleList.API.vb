' Holds the database credentials and the cache shared by every Get call on one instance of this
' simple-list API.
Imports TELRAREL.Common.DAL.Framework

Namespace DAL.Silos.TaxSelfEmploymentVehicle_USSimpleList
Public Class API
#Region " Properties "
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxSelfEmploymentVehicle_USSimpleList"
#End Region

#Region " Constructors "
    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
#End Region

    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' True only when exactly one cached item has the ID, so zero or duplicate matches give
            ' False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

End Class

Public Class CacheExpiry

End Class
End Namespace
