' Holds one cached result table for tax self-employment rows, keyed by TaxSelfEmploymentID, and
' hands out per-user copies of it. ApplyLinq takes the rows already in MasterData and, when a
' WebUID is given, keeps only the rows whose CLIENTID is null or belongs to a client that the
' row-security data lists for that user. It always returns a new CacheItem with the same metadata
' and its own table, so the cached source is never changed. Fields supplies the column names used
' to read the rows.
Imports SqlClient = Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxSelfEmployment
''' <summary>
''' The single TaxSelfEmploymentID is both the stored-procedure key and the identity of the cached
''' table.
''' </summary>
Public Class CacheItem
	Inherits Framework.CacheItem

	Public Property TaxSelfEmploymentID As Integer?

	''' <summary>
	''' Each read builds a new list and a new parameter object, so callers can add the result to a
	''' command without sharing parameter instances.
	''' </summary>
	Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
		Get
			Return New List(Of SqlClient.SqlParameter) From {
				DAL.Helpers.ParameterHelper.CreateParameter("TaxSelfEmploymentID", SqlDbType.Int, ParameterDirection.Input, TaxSelfEmploymentID)
			}
		End Get
	End Property

	''' <summary>
	''' Holds only the key parameter, copied into a separate list, because this item has no extra
	''' filter flags.
	''' </summary>
	Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
		Get
			Dim ListOfSqlParameters As New List(Of SqlClient.SqlParameter)
			ListOfSqlParameters.AddRange(SQLParameters)
			Return ListOfSqlParameters
		End Get
	End Property

	Public Sub New()
	End Sub

	Public Sub New(ByVal TaxSelfEmploymentID As Integer?)
		Me.TaxSelfEmploymentID = TaxSelfEmploymentID
	End Sub

	''' <summary>
	''' Copies the cache metadata to a new item, then gives it a table that is either row-filtered
	''' by client or a full copy, depending on whether WebUID has a value.
	''' </summary>
	Public Function ApplyLinq(WebUID As Integer?) As CacheItem
		'we make a list the cache item(s) for each call on the DB
		'we need to filter out the Rows based on parameters?
		'one DB call could end up with many cache items.
		'when you have a success 18977 we INSERT the Table, then the API CHECKS to see if the correlating cache item has already been loaded, if it hasn't we
		'load it up off the master
		Dim NewCacheItem As New CacheItem(TaxSelfEmploymentID) With {
			.CacheItemID = Me.CacheItemID,
			.CacheExpiryMins = Me.CacheExpiryMins,
			.ExpiryDateTime = Me.ExpiryDateTime,
			.ProcName = Me.ProcName,
			.RootName = Me.RootName,
			.RootDisplayName = Me.RootDisplayName,
			.IsMaxRows = Me.IsMaxRows
			}

		Dim l_ClientList As New List(Of Integer?)

		If WebUID.HasValue Then
			' Collects the distinct CLIENTID values that the row-security lookup returns for this
			' user. For example, security rows with CLIENTID 5, 5 and 7 give the list {5, 7}.
			l_ClientList = TELRAREL.Common.Helpers.GeneralHelpers.DistinctValues(Of Integer?)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, RowSecurity.Fields.CLIENTID)
		End If

		If WebUID.HasValue Then
			Dim results As IEnumerable(Of DataRow)
			Try
				' With the list {5, 7}, rows whose CLIENTID is 5, 7 or null are kept and a row
				' with CLIENTID 9 is dropped. Rows with no client are visible to every user.
				results = From row In MasterData
						  Where Not WebUID.HasValue OrElse Not row.Field(Of Integer?)(Fields.CLIENTID).HasValue OrElse l_ClientList.Contains(row.Field(Of Integer?)(Fields.CLIENTID))
						  Select row
			Catch ex As Exception
				Throw New Exception("Linq filtering exception for TaxSelfEmployment", ex)
			End Try
			' CopyToDataTable throws on an empty sequence, so when no row passes, Clone gives a
			' table with the schema and no rows.
			If results IsNot Nothing AndAlso results.Count > 0 Then
				NewCacheItem.MasterData = results.CopyToDataTable
			Else
				NewCacheItem.MasterData = MasterData.Clone
			End If
		Else
			' When there is no user to filter by, every row is returned in an independent copy of
			' the table.
			NewCacheItem.MasterData = MasterData.Copy
		End If

		Return NewCacheItem
	End Function

End Class

''' <summary>
''' Column-name constants used to read fields from rows of this table by name.
''' </summary>
Public Module Fields
	Public ADDRESSID As String = "ADDRESSID"
	Public BUSINESSNAME As String = "BUSINESSNAME"
	Public BUSINESSSQFT As String = "BUSINESSSQFT"
	Public CLIENTID As String = "CLIENTID"
	Public CURRENCYID As String = "CURRENCYID"
	Public FULLADDRESS As String = "FULLADDRESS"
	Public HOMESQFT As String = "HOMESQFT"
	Public INCOME As String = "INCOME"
	Public LOCALTAX As String = "LOCALTAX"
	Public LOCALTAXYNANSWERID As String = "LOCALTAXYNANSWERID"
	Public NOTES As String = "NOTES"
	Public STARTDATE As String = "STARTDATE"
	Public TAXRETURNID As String = "TAXRETURNID"
	Public TAXSELFEMPLOYMENTID As String = "TAXSELFEMPLOYMENTID"
	Public TSJTYPEID As String = "TSJTYPEID"
	Public USEDHOMEYNANSWERID As String = "USEDHOMEYNANSWERID"
	Public EXCHANGERATE As String = "EXCHANGERATE"
	Public CURRENCYCODE As String = "CURRENCYCODE"
	Public VERSIONNO As String = "VERSIONNO"
	Public LOCALTAX_ISYES As String = "LOCALTAX_ISYES"
	Public USEDHOME_ISYES As String = "USEDHOME_ISYES"
	Public ISVERSION2ORGREATER As String = "ISVERSION2ORGREATER"
	Public INCLSPOUSE_ISNO As String = "INCLSPOUSE_ISNO"
	Public EXPENSEYNANSWERID As String = "EXPENSEYNANSWERID"
	Public HASADDRESSID As String = "HASADDRESSID"
	Public HASNOADDRESSID As String = "HASNOADDRESSID"
	Public TAXSELFEMPLOYMENTFULLNAME As String = "TAXSELFEMPLOYMENTFULLNAME"
	Public USDINCOME As String = "USDINCOME"
	Public USDLOCALTAX As String = "USDLOCALTAX"

	Public BUSINESSACTIVITYID As String = "BUSINESSACTIVITYID"
	Public PRIORYEARINCOMEUSD As String = "PRIORYEARINCOMEUSD"
	Public OTHERBUSINESSACTIVITYNAME As String = "OTHERBUSINESSACTIVITYNAME"
	Public BUSINESSACTIVITYAREAID As String = "BUSINESSACTIVITYAREAID"

	Public ISVERSION3ORLESS As String = "ISVERSION3ORLESS"
	Public ISVERSION4ORGREATER As String = "ISVERSION4ORGREATER"
	Public HASNOPROFORMADATA As String = "HASNOPROFORMADATA"
	Public HASPROFORMADATA As String = "HASPROFORMADATA"
	Public BUSINESSACTIVITYCODE As String = "BUSINESSACTIVITYCODE"
	Public EXCHANGERATETEXT As String = "EXCHANGERATETEXT"

End Module
End Namespace
