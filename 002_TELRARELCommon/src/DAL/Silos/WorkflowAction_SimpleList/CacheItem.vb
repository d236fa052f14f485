' Holds one WorkflowAction_SimpleList query: its four filter values and the rows loaded for them.
' API.Get turns the filters into stored-procedure parameters through SQLParameters, then calls
' ApplyLinq to narrow the cached MasterData to the caller's own filters. ApplyLinq returns a new
' item, so the cached one keeps its full row set for later callers with different filters.
Imports SqlClient = Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.WorkflowAction_SimpleList
    Public Class CacheItem
        Inherits Framework.CacheItem

#Region " Properties "

        Public Property IsActive As Boolean
        Public Property WorkflowActionID As Integer?
        Public Property WorkflowStatusID As Integer?
        Public Property WorkflowTypeID As Integer?

        ''' <summary>
        ''' Builds a new list on each read, in the order IsActive, WorkflowActionID,
        ''' WorkflowStatusID, WorkflowTypeID; API.Get reads it once to store Parameters and again to
        ''' fill the command.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Return New List(Of SqlClient.SqlParameter) From {
                    ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive),
                    ParameterHelper.CreateParameter("WorkflowActionID", SqlDbType.Int, ParameterDirection.Input, WorkflowActionID),
                    ParameterHelper.CreateParameter("WorkflowStatusID", SqlDbType.Int, ParameterDirection.Input, WorkflowStatusID),
                    ParameterHelper.CreateParameter("WorkflowTypeID", SqlDbType.Int, ParameterDirection.Input, WorkflowTypeID)
                }
            End Get
        End Property

        ''' <summary>
        ''' Copies SQLParameters, so it always has four entries; ApplyLinq uses only its count.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get

                Dim params As New List(Of SqlClient.SqlParameter)
                params.AddRange(SQLParameters)

                Return params

            End Get
        End Property

#End Region

#Region " Constructors "

        Public Sub New()

        End Sub

        Public Sub New(IsActive As Boolean, WorkflowActionID As Integer?, WorkflowStatusID As Integer?, WorkflowTypeID As Integer?)

            Me.IsActive = IsActive
            Me.WorkflowActionID = WorkflowActionID
            Me.WorkflowStatusID = WorkflowStatusID
            Me.WorkflowTypeID = WorkflowTypeID

        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' Example: an item cached with IsActive False and no IDs, called with IsActive True and
        ''' WorkflowStatusID 5, returns only the rows whose ISACTIVE is true and WORKFLOWSTATUSID is
        ''' 5.
        ''' </summary>
        Public Function ApplyLinq(IsActive As Boolean, WorkflowActionID As Integer?, WorkflowStatusID As Integer?, WorkflowTypeID As Integer?) As CacheItem

            ' The values passed to the constructor are replaced at once by the With block, so the
            ' result carries the caller's filters while keeping this item's ID, expiry and
            ' max-rows state.
            Dim result As New CacheItem(Me.IsActive, Me.WorkflowActionID, Me.WorkflowStatusID, Me.WorkflowTypeID) With {
            .IsActive = IsActive,
            .WorkflowActionID = WorkflowActionID,
            .WorkflowStatusID = WorkflowStatusID,
            .WorkflowTypeID = WorkflowTypeID,
            .CacheItemID = Me.CacheItemID,
            .CacheExpiryMins = Me.CacheExpiryMins,
            .ExpiryDateTime = Me.ExpiryDateTime,
            .ProcName = Me.ProcName,
            .RootName = Me.RootName,
            .RootDisplayName = Me.RootDisplayName,
            .IsMaxRows = Me.IsMaxRows
            }

            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

                Dim mydata As IEnumerable(Of DataRow)
                Try

                    ' A clause passes every row when its filter is unset; IsActive False sets no
                    ' filter, only True does. When an ID filter is set, a row whose column is null
                    ' gives no match and is dropped.
                    mydata = From row In MasterData
                             Where If(result.IsActive = True, result.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE), True) _
                               AndAlso If(result.WorkflowActionID IsNot Nothing, If(result.WorkflowActionID Is Nothing, False, row.Field(Of Integer?)(Fields.WORKFLOWACTIONID) = result.WorkflowActionID), True) _
                               AndAlso If(result.WorkflowStatusID IsNot Nothing, If(result.WorkflowStatusID Is Nothing, False, row.Field(Of Integer?)(Fields.WORKFLOWSTATUSID) = result.WorkflowStatusID), True) _
                               AndAlso If(result.WorkflowTypeID IsNot Nothing, If(result.WorkflowTypeID Is Nothing, False, row.Field(Of Integer?)(Fields.WORKFLOWTYPEID) = result.WorkflowTypeID), True)
                             Select row
                    ' Forces the query to run inside the Try, so a column-type error shows up here
                    ' and is wrapped below.
                    mydata = mydata.ToList()

                Catch ex As Exception
                    Throw New Exception($"Linq filtering exception for {NameOf(WorkflowAction_SimpleList)}", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so an empty result falls back to
                ' Clone, which keeps the columns with no rows.
                If mydata IsNot Nothing AndAlso mydata.Count > 0 Then
                    result.MasterData = mydata.CopyToDataTable
                Else
                    result.MasterData = MasterData.Clone
                End If

            Else
                result.MasterData = MasterData.Copy
            End If

            Return result

        End Function

#End Region

    End Class
End Namespace
