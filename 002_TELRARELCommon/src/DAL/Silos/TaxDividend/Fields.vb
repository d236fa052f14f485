' Column names used to read fields of TaxDividend result rows by name; CacheItem.ApplyLinq takes
' CLIENTID from here for its row-security filter.
Namespace DAL.Silos.TaxDividend

	Public Module Fields

		''' <summary>
		''' Each value must equal the column name the stored procedure returns, or row.Field fails
		''' to find the column.
		''' </summary>
		Public CLIENTID As String = "CLIENTID"
		Public COUNTRYID As String = "COUNTRYID"
		Public CURRENCYID As String = "CURRENCYID"
		Public DIVIDENDAMT As String = "DIVIDENDAMT"
		Public INCLSPOUSE_ISNO As String = "INCLSPOUSE_ISNO"
		Public PAYERNAME As String = "PAYERNAME"
		Public TAXAMT As String = "TAXAMT"
		Public TAXDIVIDENDID As String = "TAXDIVIDENDID"
		Public TAXRETURNID As String = "TAXRETURNID"
		Public TSJTYPEID As String = "TSJTYPEID"
		Public VERSIONNO As String = "VERSIONNO"

		Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
		Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
		Public TAXDIVIDENDFULLNAME As String = "TAXDIVIDENDFULLNAME"
		Public EXCHANGERATE As String = "EXCHANGERATE"
		Public USDDIVIDENDAMT As String = "USDDIVIDENDAMT"
		Public USDTAXAMT As String = "USDTAXAMT"
		Public PRIORYEARDIVIDENDAMTUSD As String = "PRIORYEARDIVIDENDAMTUSD"
		Public HASPROFORMADATA As String = "HASPROFORMADATA"
		Public EXCHANGERATETEXT As String = "EXCHANGERATETEXT"

	End Module

End Namespace
