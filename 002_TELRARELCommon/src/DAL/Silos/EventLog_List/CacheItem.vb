' Holds one EventLog_List load together with the four nullable filter values it was read for.
' SQLParameters turns those values into the procedure's inputs, and ApplyLinq hands callers a
' detached copy of the item.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.EventLog_List
''' <summary>
''' Cache entry for EventLog_List. Its values drive both the stored procedure parameters and the
''' in-memory filter.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem

    ''' <summary>
    ''' The API compares these with the request values to decide whether this item can answer a
    ''' call.
    ''' </summary>
    Public Property EventStatusID As Integer?
    Public Property JobID As Integer?
    Public Property FromDateTime As Date?
    Public Property ToDateTime As Date?



    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            ' Builds a new list on each read, with one input parameter per filter value;
            ' FromDateTime and ToDateTime are typed as DateTime.
            Return New List(Of SqlParameter) From {ParameterHelper.CreateParameter("EventStatusID", SqlDbType.Int, ParameterDirection.Input, EventStatusID),
                     ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID),
                     ParameterHelper.CreateParameter("FromDateTime", SqlDbType.DateTime, ParameterDirection.Input, FromDateTime),
                     ParameterHelper.CreateParameter("ToDateTime", SqlDbType.DateTime, ParameterDirection.Input, ToDateTime)}
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim paramList As New List(Of SqlParameter)
            paramList.AddRange(SQLParameters)
            Return paramList
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Function ApplyLinq() As CacheItem

        ' Filter values and metadata are copied; QueryTimeout, MaxRows and Parameters are not, so
        ' the returned item carries none of them. MasterData must already be set, because Copy is
        ' called on it.
        Dim result As New CacheItem() With {.EventStatusID = EventStatusID, .JobID = JobID, .FromDateTime = FromDateTime, .ToDateTime = ToDateTime}

        result.CacheItemID = CacheItemID
        result.CacheExpiryMins = CacheExpiryMins
        result.ExpiryDateTime = ExpiryDateTime
        result.ProcName = ProcName
        result.RootName = RootName
        result.RootDisplayName = RootDisplayName
        result.IsMaxRows = IsMaxRows
        ' The procedure has already filtered the rows; the caller gets its own copy.
        result.MasterData = MasterData.Copy

        Return result

    End Function

End Class
End Namespace
