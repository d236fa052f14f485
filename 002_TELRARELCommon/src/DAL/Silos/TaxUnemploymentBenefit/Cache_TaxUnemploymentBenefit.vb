' Holds a cache entry for the unemployment-benefit silo, keyed by an optional benefit ID that
' becomes its only stored-procedure parameter, together with the column names of its rows.
' ApplyLinq makes a copy of the entry limited to the rows whose client a given web user may see,
' found through a row security lookup. With no user, it copies the whole table.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxUnemploymentBenefit
Public Class CacheItem
	Inherits Framework.CacheItem

	Public Property TaxUnemploymentBenefitID As Integer?

	''' <summary>
	''' Builds a new one-element list on each call, and a Nothing ID is passed to CreateParameter as
	''' it is.
	''' </summary>
	Public ReadOnly Property SQLParameters As List(Of SQLParameter)
		Get
			Return New List(Of SQLParameter) From {
				Helpers.ParameterHelper.CreateParameter("TaxUnemploymentBenefitID", SqlDbType.Int, ParameterDirection.Input, TaxUnemploymentBenefitID)
			}
		End Get
	End Property

	''' <summary>
	''' Returns a new list with the same parameters as SQLParameters, so a caller can add to it
	''' without changing the original.
	''' </summary>
	Public ReadOnly Property LinqParameters As List(Of SQLParameter)
		Get
			Dim lc As New List(Of SQLParameter)
			lc.AddRange(SQLParameters)

			Return lc
		End Get
	End Property

	Public Sub New()
	End Sub

	Public Sub New(ByVal TaxUnemploymentBenefitID As Integer?)
		Me.TaxUnemploymentBenefitID = TaxUnemploymentBenefitID
	End Sub

	''' <summary>
	''' Copies the metadata into a new entry, and the MasterData of this entry is never changed.
	''' </summary>
	Public Function ApplyLinq(ByVal WebUID As Integer?) As CacheItem
		Dim newCache = New CacheItem(TaxUnemploymentBenefitID) With {
			.CacheItemID = CacheItemID,
			.CacheExpiryMins = CacheExpiryMins,
			.ExpiryDateTime = ExpiryDateTime,
			.ProcName = ProcName,
			.RootName = RootName,
			.RootDisplayName = RootDisplayName,
			.IsMaxRows = IsMaxRows
		}

		Dim ClientIDs As New List(Of Integer?)
		If WebUID IsNot Nothing Then
			' ClientIDs are the distinct CLIENTID values in the row security data for this user.
			ClientIDs = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
		End If

		If WebUID IsNot Nothing Then
			Dim l As IEnumerable(Of DataRow)
			Try
				' Keeps a row if its CLIENTID is null or is in ClientIDs. For example, with
				' ClientIDs {3, 7}, rows with client 3, null and 5 keep the first two.
				l = (From row In MasterData Where (WebUID Is Nothing OrElse row.Field(Of Integer?)(Fields.CLIENTID) Is Nothing OrElse ClientIDs.Contains(row.Field(Of Integer?)(Fields.CLIENTID))) Select row)
			Catch ex As Exception
				Throw New Exception("Linq filtering exception for TaxUnemploymentBenefit", ex)
			End Try

			If l IsNot Nothing AndAlso l.Count > 0 Then
				newCache.MasterData = l.CopyToDataTable
			Else
				' CopyToDataTable throws on an empty sequence, so when no rows match, Clone gives
				' the same columns with no rows.
				newCache.MasterData = MasterData.Clone
			End If
		Else
			' Copy keeps both the schema and the rows, separate from the cached table.
			newCache.MasterData = MasterData.Copy
		End If

		Return newCache
	End Function

End Class
''' <summary>
''' Column-name keys used with row.Field to read this silo's rows.
''' </summary>
Public Module Fields

	Public TAXUNEMPLOYMENTBENEFITID As String = "TAXUNEMPLOYMENTBENEFITID"
	Public TAXRETURNID As String = "TAXRETURNID"
	Public CLIENTID As String = "CLIENTID"
	Public BENEFITTYPEID As String = "BENEFITTYPEID"
	Public OTHERBENEFITTYPENAME As String = "OTHERBENEFITTYPENAME"
	Public UNEMPLOYMENTBENEFITFULLNAME As String = "UNEMPLOYMENTBENEFITFULLNAME"
	Public TSJTYPEID As String = "TSJTYPEID"
	Public INCLSPOUSE_ISNO As String = "INCLSPOUSE_ISNO"
	Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
	Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
	Public COUNTRYID As String = "COUNTRYID"
	Public BENEFITAMT As String = "BENEFITAMT"
	Public CURRENCYID As String = "CURRENCYID"

End Module
End Namespace
