Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TeamLeaveAllowance
Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

    Public Property [DBUserID] As Integer?
    Public Property [TeamLeaveID] As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, Me.DBUserID),
                ParameterHelper.CreateParameter("TeamLeaveID", SqlDbType.Int, ParameterDirection.Input, Me.TeamLeaveID)
           }
        End Get
    End Property

    ''' <summary>
    ''' Always holds both parameters, so ApplyLinq always takes its filtering branch.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim result As New List(Of SqlParameter)
            result.AddRange(SQLParameters)

            Return result
        End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(DBUserID As Integer?, TeamLeaveID As Integer?)
        Me.DBUserID = DBUserID
        Me.TeamLeaveID = TeamLeaveID
    End Sub

    ''' <summary>
    ''' Returns a copy of this entry keyed by the requested TeamLeaveID, with MasterData narrowed to
    ''' matching rows. Nothing keeps every row. No match gives an empty table, never Nothing.
    ''' </summary>
    Public Function ApplyLinq(TeamLeaveID As Integer?) As TELRAREL.Common.DAL.Silos.TeamLeaveAllowance.CacheItem

        'If Linq filtered parameters are supplied then apply them
        'On the return.

        Dim ApplyParameterBlock As New CacheItem(DBUserID, Me.TeamLeaveID) With {
            .TeamLeaveID = TeamLeaveID
        }

        ' Metadata is copied by hand; a base property not listed here is not carried over to the
        ' result.
        ApplyParameterBlock.CacheItemID = Me.CacheItemID
        ApplyParameterBlock.CacheExpiryMins = Me.CacheExpiryMins
        ApplyParameterBlock.ExpiryDateTime = Me.ExpiryDateTime
        ApplyParameterBlock.ProcName = Me.ProcName
        ApplyParameterBlock.RootName = Me.RootName
        ApplyParameterBlock.RootDisplayName = Me.RootDisplayName
        ApplyParameterBlock.IsMaxRows = Me.IsMaxRows

        'Find all rows that match the filter in MasterData, if any
        'If there are any, extract them into a new data table
        'If not, send the Master Data table (the will be a table with rows and columns or dervived from the Proc but
        'containing no data rows! (Remember that the ReturnData() Function will handle converting this to success/no data
        'as apopriate.

        If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then

            Dim returnRows As IEnumerable(Of DataRow)
            Try
                ' Field(Of Integer?) reads DBNull as Nothing, so such rows are dropped whenever a
                ' TeamLeaveID is requested.
                returnRows = (From row As DataRow In Me.MasterData
                              Where (ApplyParameterBlock.TeamLeaveID Is Nothing OrElse
                                     (ApplyParameterBlock.TeamLeaveID.HasValue AndAlso row.Field(Of Integer?)(Fields.TEAMLEAVEID) = ApplyParameterBlock.TeamLeaveID))
                              Select row)
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for TeamLeaveAllowance", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so no match falls back to Clone: same
            ' columns, no rows.
            If returnRows IsNot Nothing AndAlso returnRows.Count > 0 Then
                ApplyParameterBlock.MasterData = returnRows.CopyToDataTable
            Else
                ApplyParameterBlock.MasterData = Me.MasterData.Clone
            End If

        Else
            ApplyParameterBlock.MasterData = Me.MasterData.Copy
        End If

        'Return the modified object
        Return ApplyParameterBlock
    End Function

End Class
End Namespace
