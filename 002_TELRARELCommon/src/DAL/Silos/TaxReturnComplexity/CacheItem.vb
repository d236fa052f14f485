' Holds a nullable tax return ID as the cache key for tax return complexity data and turns it into
' one SQL Int input parameter named TaxReturnID; each property read builds new parameter objects,
' so lists from separate reads share nothing.
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TaxReturnComplexity

	Public Class CacheItem
		Inherits Framework.CacheItem

		Public Property TaxReturnID As Integer?

		Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
			Get
				Dim parameters As New List(Of Microsoft.Data.SqlClient.SqlParameter)
				parameters.Add(ParameterHelper.CreateParameter("TaxReturnID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, TaxReturnID))
				Return parameters
			End Get
		End Property

		''' <summary>
		''' LinqParameters copies every entry of a freshly built SQLParameters list, so adding to
		''' either list leaves the other unchanged.
		''' </summary>
		Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
			Get
				Dim parameters As New List(Of Microsoft.Data.SqlClient.SqlParameter)
				parameters.AddRange(SQLParameters)
				Return parameters
			End Get
		End Property

		Public Sub New()

		End Sub

		Public Sub New(ByVal TaxReturnID As Integer?)
			Me.TaxReturnID = TaxReturnID
		End Sub

	End Class

End Namespace
