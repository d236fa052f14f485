' Exposes the optional TaxReturnID as a stored-procedure input parameter. LinqParameters returns a
' separate list that holds the same parameters SQLParameters builds.
Imports Microsoft.Data

Namespace DAL.Silos.TaxReturn_EducationExpense
Partial Public Class CacheItem

#Region " Read only Fields "

	Public Property TaxReturnID As Integer?

#End Region

#Region " SQLParameters "

	Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
		Get
			' Each read builds a new list, so adding to one caller's list does not change later
			' reads.
			Return New List(Of SqlClient.SqlParameter) From {
			Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
			}
		End Get
	End Property

	Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
		Get
			Dim Parameters As New List(Of SqlClient.SqlParameter)
			Parameters.AddRange(SQLParameters)
			Return Parameters
		End Get
	End Property

#End Region

End Class
End Namespace
