' Holds a cache entry for the benefit list, keyed by an optional tax return ID that becomes its
' only stored-procedure parameter, along with the column names of the list rows.
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers.Extensions
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxUnemploymentBenefit_List
Public Class CacheItem
	Inherits Framework.CacheItem

	Public Property TaxReturnID As Integer?

	''' <summary>
	''' Builds a new list on each call, and a Nothing TaxReturnID is passed through as it is.
	''' </summary>
	Public ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
			Return New List(Of SqlParameter) From {
				Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
			}
		End Get
	End Property

	Public ReadOnly Property LinqParameters As List(Of SQLParameter)
		Get
			Dim lc As New List(Of SQLParameter)
			lc.AddRange(SQLParameters)

			Return lc
		End Get
	End Property

	Public Sub New()
	End Sub

	Public Sub New(ByVal TaxReturnID As Integer?)
		Me.TaxReturnID = TaxReturnID
	End Sub

End Class
''' <summary>
''' Column keys for list rows, which carry display values such as country name and currency code.
''' </summary>
Public Module Fields

	Public TAXUNEMPLOYMENTBENEFITID As String = "TAXUNEMPLOYMENTBENEFITID"
	Public TAXRETURNID As String = "TAXRETURNID"
	Public COUNTRYNAME As String = "COUNTRYNAME"
	Public TSJTYPENAME As String = "TSJTYPENAME"
	Public COMPOSITEBENEFITTYPENAME As String = "COMPOSITEBENEFITTYPENAME"
	Public BENEFITAMT As String = "BENEFITAMT"
	Public CURRENCYCODE As String = "CURRENCYCODE"

End Module
End Namespace
