' Holds one cached change-log report list result, keyed by an optional TaxReturnID that becomes
' the stored procedure's single input parameter.
Imports Microsoft.Data

Namespace DAL.Silos.ChangeLog_ReportList

Public Class CacheItem
	Inherits DAL.Framework.CacheItem
	Public Property TaxReturnID As Int32?
	''' <summary>
	''' Each read builds a new list, so repeated reads never share the same list instance.
	''' </summary>
	Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
		Get
			Return New List(Of SqlClient.SqlParameter) From {
				Common.DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, Me.TaxReturnID)
			}
		End Get
	End Property

	''' <summary>
	''' Currently holds exactly the SQL parameters, copied into a separate list.
	''' </summary>
	Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
		Get
			Dim parameters As New List(Of SqlClient.SqlParameter)
			parameters.AddRange(Me.SQLParameters)


			Return parameters
		End Get
	End Property
	''' <summary>
	''' Leaves TaxReturnID as Nothing.
	''' </summary>
	Public Sub New()
	End Sub
	Public Sub New(
			TaxReturnID As Int32?
		)
		Me.TaxReturnID = TaxReturnID
	End Sub
End Class
End Namespace
