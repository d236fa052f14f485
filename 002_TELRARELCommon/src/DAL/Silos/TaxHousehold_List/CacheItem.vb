' Holds one TaxHousehold_List request: the optional TaxReturnID it is keyed on, plus the base
' framework cache state. SQLParameters builds a fresh single-parameter list on each read, and
' LinqParameters returns a separate copy of that list, so callers never share parameter objects.
Imports Microsoft.Data

Namespace DAL.Silos.TaxHousehold_List

	Public Class CacheItem
		Inherits TELRAREL.Common.DAL.Framework.CacheItem

#Region "Parameters"

		Public Property TaxReturnID As Integer?

		Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
			Get
				Dim result As New List(Of SqlClient.SqlParameter) From {DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)}
				Return result
			End Get
		End Property

		Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
			Get
				Dim result As New List(Of SqlClient.SqlParameter)
				result.AddRange(SQLParameters)
				Return result
			End Get
		End Property

#End Region

#Region "Constructors"

		Public Sub New()
		End Sub

		Public Sub New(TaxReturnID As Integer?)
			Me.TaxReturnID = TaxReturnID
		End Sub

#End Region

	End Class

End Namespace
