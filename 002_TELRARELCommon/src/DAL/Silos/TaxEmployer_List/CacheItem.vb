' Adds the single input, TaxReturnID, to the shared Framework.CacheItem state; the API matches
' cached entries on it. Each read of SQLParameters builds the procedure's one Int parameter from
' it, and LinqParameters copies that list.
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxEmployer_List

Public Class CacheItem
	Inherits Framework.CacheItem


#Region "Input Parameters"
	Public Property TaxReturnID As Integer?
#End Region

#Region "Parameters Properties"
	Public ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
			' A Nothing TaxReturnID is handed to CreateParameter unchanged, and that helper
			' decides how it is sent.
			Return New List(Of SqlParameter) From {
			Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
			}
		End Get
	End Property
	Public ReadOnly Property LinqParameters As List(Of SqlParameter)
		Get
			Dim linqParams As New List(Of SqlParameter)
			linqParams.AddRange(SQLParameters)
			Return linqParams
		End Get
	End Property


#End Region

	Public Sub New()
		MyBase.New()
	End Sub
	Public Sub New(TaxReturnID As Integer?)
		MyBase.New()
		'Cache Item Parameters
		Me.TaxReturnID = TaxReturnID
	End Sub

End Class
End Namespace
