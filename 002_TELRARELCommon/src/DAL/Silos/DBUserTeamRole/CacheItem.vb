' Cache entry for a DBUserTeamRole read, keyed by a nullable DBUserID that Get compares when it
' searches for a reusable item.
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.DBUserTeamRole

	Public Class CacheItem
		Inherits TELRAREL.Common.DAL.Framework.CacheItem

		Public Property DBUserID As System.Nullable(Of Integer)

		''' <summary>
		''' A new list and a new parameter are built on each read, so each command can own its own
		''' SqlParameter.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Return New List(Of SqlParameter) From
						{Helpers.ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, DBUserID)}
			End Get
		End Property

		Public ReadOnly Property LinqParameters As List(Of SqlParameter)
			Get
				Dim result As New List(Of SqlParameter)
				result.AddRange(SQLParameters)
				Return result
			End Get
		End Property

		Public Sub New()
		End Sub
		Public Sub New( _
			ByVal DBUserID As System.Nullable(Of Integer))

			Me.DBUserID = DBUserID

		End Sub
	End Class
End Namespace
