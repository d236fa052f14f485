' Holds one cached WorkflowAction result and the four values that keyed it. SQLParameters turns
' those values into procedure inputs. ApplyLinq then narrows a copy of the cached MasterData to a
' new request's status, active and not-universal values, keeping WorkflowTypeID from the cached
' item. This lets one loaded table serve several requests.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.WorkflowAction
''' <summary>
''' Cache entry for WorkflowAction. Its values drive both the stored procedure parameters and the
''' in-memory filter.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem

    ''' <summary>
    ''' Nothing sends a null parameter to the procedure and, in ApplyLinq, turns off the status
    ''' filter.
    ''' </summary>
    Public Property WorkflowStatusID As Integer?
    Public Property WorkflowTypeID As Integer?
    ''' <summary>
    ''' When True, ApplyLinq keeps only rows whose ISACTIVE is True; when False it keeps every row.
    ''' </summary>
    Public Property IsActive As Boolean
    Public Property IsNotUniversal As Boolean

    ''' <summary>
    ''' The list is built fresh on each read, so each caller gets its own SqlParameter objects.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {ParameterHelper.CreateParameter("WorkflowStatusID", SqlDbType.Int, ParameterDirection.Input, WorkflowStatusID),
                     ParameterHelper.CreateParameter("WorkflowTypeID", SqlDbType.Int, ParameterDirection.Input, WorkflowTypeID),
                     ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive),
                     ParameterHelper.CreateParameter("IsNotUniversal", SqlDbType.Bit, ParameterDirection.Input, IsNotUniversal)}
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

    Public Sub New(WorkflowStatusID As Integer?, WorkflowTypeID As Integer?, IsActive As Boolean, IsNotUniversal As Boolean)
        Me.WorkflowStatusID = WorkflowStatusID
        Me.WorkflowTypeID = WorkflowTypeID
        Me.IsActive = IsActive
        Me.IsNotUniversal = IsNotUniversal
    End Sub

    ''' <summary>
    ''' Example: ApplyLinq(5, True, False) keeps rows with WORKFLOWSTATUSID 5 and ISACTIVE True,
    ''' whatever their ISNOTUNIVERSAL value.
    ''' </summary>
    Public Function ApplyLinq(WorkflowStatusID As Integer?, IsActive As Boolean, IsNotUniversal As Boolean) As CacheItem

        ' Starts from this item's values so that WorkflowTypeID, which has no argument here,
        ' carries over; the next three lines replace the other keys.
        Dim result As New CacheItem(Me.WorkflowStatusID, Me.WorkflowTypeID, Me.IsActive, Me.IsNotUniversal)
        result.WorkflowStatusID = WorkflowStatusID
        result.IsActive = IsActive
        result.IsNotUniversal = IsNotUniversal
        result.CacheItemID = CacheItemID
        result.CacheExpiryMins = CacheExpiryMins
        result.ExpiryDateTime = ExpiryDateTime
        result.ProcName = ProcName
        result.RootName = RootName
        result.RootDisplayName = RootDisplayName
        result.IsMaxRows = IsMaxRows
        If LinqParameters IsNot Nothing AndAlso (LinqParameters.Count > 0) Then
            Dim rows As IEnumerable(Of DataRow)
            Try
                rows = From row In MasterData
                      Where (If(result.WorkflowStatusID Is Nothing, True, row.Field(Of Integer?)(Fields.WORKFLOWSTATUSID) = result.WorkflowStatusID)) AndAlso (If(result.IsActive, row.Field(Of Boolean?)(Fields.ISACTIVE) = True, True)) AndAlso (If(result.IsNotUniversal, row.Field(Of Boolean?)(Fields.ISNOTUNIVERSAL) = True, True))
                      Select row
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for WorkflowAction", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so when nothing matches, Clone supplies
            ' an empty table with the same columns.
            If (Not rows Is Nothing) AndAlso rows.Count > 0 Then
                result.MasterData = rows.CopyToDataTable
            Else
                result.MasterData = MasterData.Clone
            End If
        Else
            result.MasterData = MasterData.Copy
        End If

        Return result

    End Function

End Class
End Namespace
