' Holds this instance's cache of fetched list results and the credentials used to query the
' database. The Get member of the same partial class reads and fills CacheItemList.
Imports TELRAREL.Common.DAL.Framework
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxSelfEmploymentVehicle_NonUSList
Partial Public Class API

#Region "fields"

    Private ReadOnly _appDbCredentials As AppDBCredentials

#End Region

#Region "Properties"

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "TaxSelfEmploymentVehicle_NonUSList"

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' Returns True only when exactly one cached item has this ID, so none and duplicates
            ' both give False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

#End Region

#Region "New()"

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#End Region

End Class
End Namespace
