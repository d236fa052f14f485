' Holds one WorkflowType cache entry: its two filter values, its loaded table and the metadata
' inherited from Framework.CacheItem. API.Get builds its procedure parameters from this entry,
' caches the entry after a load, and then calls ApplyLinq to return a filtered copy of it.
Imports TELRAREL.Common.DAL.Helpers.SortHelper
Imports Microsoft.Data
Namespace DAL.Silos.WorkflowType

    Public Class CacheItem
        Inherits Framework.CacheItem

#Region " Public Properties "

		Public Property WorkflowTypeID As Integer?
		Public Property WorkflowTypeName As String

		''' <summary>
		''' A new parameter list is built on each read, because a SqlParameter cannot be added to
		''' more than one command's collection.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
			Get
				Return New List(Of SqlClient.SqlParameter) From
				{
					Helpers.ParameterHelper.CreateParameter("WorkflowTypeID", SqlDbType.Int, ParameterDirection.Input, WorkflowTypeID), _
					Helpers.ParameterHelper.CreateParameter("WorkflowTypeName", SqlDbType.VarChar, ParameterDirection.Input, WorkflowTypeName) _
				}
			End Get
		End Property

		Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
			Get
				Dim lp As New List(Of SqlClient.SqlParameter)
				lp.AddRange(SQLParameters)
				Return lp
            End Get
        End Property

#End Region

#Region " Constructor "

		Public Sub New()
		End Sub

		Public Sub New(WorkflowTypeID As Integer?, WorkflowTypeName As String)
			Me.WorkflowTypeID = WorkflowTypeID
			Me.WorkflowTypeName = WorkflowTypeName

        End Sub

#End Region

#Region " Public Sub "

		Public Function ApplyLinq(WorkflowTypeID As Integer?, WorkflowTypeName As String) As CacheItem

            ' The constructor arguments are immediately overwritten by the initializer, so the
            ' copy carries the caller's filters together with this entry's metadata.
            Dim sci As New CacheItem(Me.WorkflowTypeID, Me.WorkflowTypeName) With {
				.WorkflowTypeID = WorkflowTypeID,
				.WorkflowTypeName = WorkflowTypeName,
				.CacheItemID = Me.CacheItemID,
				.CacheExpiryMins = Me.CacheExpiryMins,
				.ExpiryDateTime = Me.ExpiryDateTime,
                .ProcName = Me.ProcName,
                .RootName = Me.RootName,
                .RootDisplayName = Me.RootDisplayName,
                .IsMaxRows = Me.IsMaxRows
            }

			If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then

				Dim results As IEnumerable(Of DataRow)

                Try
					' A Nothing filter matches every row, and names are compared
					' case-insensitively with a null column read as "", so the filter "abc"
					' matches the row "ABC".
					results = From row In Me.MasterData _
					Where (sci.WorkflowTypeID Is Nothing OrElse row.Field(Of Integer?)(Fields.WORKFLOWTYPEID) = sci.WorkflowTypeID) _
					AndAlso (sci.WorkflowTypeName Is Nothing OrElse If(row.Field(Of String)(Fields.WORKFLOWTYPENAME), "").ToUpper = sci.WorkflowTypeName.ToUpper) _
					Select row

				Catch ex As Exception

					Throw New Exception("Linq filtering exception for WorkflowType", ex)

				End Try

                ' CopyToDataTable throws on an empty sequence, so with no matching rows Clone
                ' returns an empty table that keeps the same columns.
                If results IsNot Nothing AndAlso results.Count > 0 Then
					sci.MasterData = results.CopyToDataTable
				Else
					sci.MasterData = Me.MasterData.Clone
				End If

			Else

				sci.MasterData = Me.MasterData.Copy

            End If

            Return sci

        End Function

#End Region

	End Class

End Namespace
