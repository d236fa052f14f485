' Holds the database credentials and a cache list for Config_EngagementLetter; besides the
' constructor, only CacheExists reads the list, and nothing here fills it.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Constants

Namespace DAL.Silos.Config_EngagementLetter
''' <summary>
''' Runs the Config_EngagementLetter procedure.
''' </summary>
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Config_EngagementLetter"

    ''' <summary>
    ''' True only when exactly one cached item has the given ID; none or duplicates give False.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item In CacheItemList
                Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)

        _appDbCredentials = appDbCredentials

    End Sub

End Class
End Namespace
