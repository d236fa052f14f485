' Holds caption helper results under an optional calendar year. That year is the only Int input
' sent to the stored procedure and the key the API matches on. The filter parameter list is a copy
' of the SQL parameters.
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxThreshold_CaptionHelper
Public Class CacheItem: Inherits Framework.CacheItem

	Public Property CalendarYear As Integer?

	Public ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
		    Dim prms As New List(Of SqlParameter)
			prms.Add(ParameterHelper.CreateParameter(NameOf(CalendarYear), SqlDbType.Int, ParameterDirection.Input, Me.CalendarYear))
			Return prms
		End Get
	End Property


	Public ReadOnly Property LinqParameters As List(Of SqlParameter)
		Get
			Dim paramList As New List(Of SqlParameter)
			paramList.AddRange(SQLParameters)
			Return paramList
		End Get
	End Property

	Public Sub New()
	End Sub

	Public Sub New(CalendarYear As Integer?)
		Me.CalendarYear = CalendarYear
	End Sub

End Class
End Namespace
