' Extends the framework CacheItem with a TaxPeriodID filter and turns that filter into the single
' input parameter for the tax-period stored procedure.
Imports System.Collections.Concurrent
Imports System.Linq
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports System.ComponentModel
Imports Microsoft.Data.SqlClient
Imports System.Data
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TaxPeriod
Public Class CacheItem
	Inherits TELRAREL.Common.DAL.Framework.CacheItem


	Public Property TaxPeriodID As Integer?

	''' <summary>
	''' A new list and a new parameter are built on each read, so every command gets its own
	''' objects.
	''' </summary>
	Public ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
			Return New List(Of SqlParameter) From {
				ParameterHelper.CreateParameter("TaxPeriodID", SqlDbType.Int, ParameterDirection.Input, TaxPeriodID)
			}
		End Get
	End Property

	''' <summary>
	''' Returns a separate copy of SQLParameters.
	''' </summary>
	Public ReadOnly Property LinqParameters As List(Of SqlParameter)
		Get
			Dim Params As New List(Of SqlParameter)
			Params.AddRange(SQLParameters)
			Return Params
		End Get
	End Property

    Public Sub New()

    End Sub

    Public Sub New(TaxPeriodID As Integer?)
        Me.TaxPeriodID = TaxPeriodID
    End Sub

End Class
End Namespace
