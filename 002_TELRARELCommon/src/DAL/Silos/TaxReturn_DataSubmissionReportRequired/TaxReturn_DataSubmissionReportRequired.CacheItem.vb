' Cache item for a report that takes no parameters: SQLParameters is always a new empty list and
' LinqParameters copies it, so the stored procedure runs with no arguments.
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_DataSubmissionReportRequired

	Public Class CacheItem
		Inherits TELRAREL.Common.DAL.Framework.CacheItem

		Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
			Get
				Return New List(Of SqlParameter)
			End Get
		End Property

		Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
			Get
				Dim oL As New List(Of SqlParameter)
				oL.AddRange(Me.SQLParameters)
				Return oL
			End Get
		End Property

		Public Sub New()
			MyBase.New
		End Sub

	End Class

End Namespace
