' Carries a single optional ProjectEfficiencyID key on top of the shared framework cache item, and
' turns that key into stored procedure parameters.
Imports System.Collections.Generic
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.ProjectEfficiency
Public Class CacheItem
	Inherits DAL.Framework.CacheItem

#Region "Properties"

	Public Property ProjectEfficiencyID As Integer?

#End Region

#Region "SQL Parameters"

	Public ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
			' A new list is built on every read, and a Nothing ID is handed to CreateParameter
			' unchanged.
			Return New List(Of SqlParameter) From {
			 CreateParameter("ProjectEfficiencyID", SqlDbType.Int, ParameterDirection.Input, ProjectEfficiencyID)
			}
		End Get
	End Property

	Public ReadOnly Property LinqParameters As List(Of SqlParameter)
		Get
			' Returns its own copy of the SQL parameters, so a caller can append to it without
			' touching SQLParameters.
			Dim RetVal As New List(Of SqlParameter)
			RetVal.AddRange(SQLParameters)
			Return RetVal
		End Get
	End Property

#End Region

#Region "Construction"

	Public Sub New()
		' Default constructor
	End Sub

	Public Sub New(ProjectEfficiencyID As Integer?)

		Me.ProjectEfficiencyID = ProjectEfficiencyID

	End Sub

#End Region

End Class

End Namespace
