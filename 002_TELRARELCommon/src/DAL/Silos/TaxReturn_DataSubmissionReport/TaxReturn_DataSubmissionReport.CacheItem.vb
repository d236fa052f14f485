' Carries the optional TaxReturnID that keys a data-submission-report cache entry and turns it
' into the single Int input parameter that API.Get passes to the stored procedure. LinqParameters
' returns a fresh copy of that list.
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_DataSubmissionReport

	Public Class CacheItem
		Inherits TELRAREL.Common.DAL.Framework.CacheItem

		Public Property TaxReturnID As Integer?

		Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
			Get
				Return New List(Of SqlParameter) From {
					TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, Me.TaxReturnID)
				}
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

		Public Sub New(ByVal TaxReturnID As Integer?)
			MyBase.New
			Me.TaxReturnID = TaxReturnID
		End Sub

	End Class

End Namespace
