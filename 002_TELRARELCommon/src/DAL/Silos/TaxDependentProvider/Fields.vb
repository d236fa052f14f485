' Names the columns of TaxDependentProvider result rows, so that DataRow lookups use one shared
' spelling instead of repeated literals.
Option Strict On
Option Explicit On
Option Infer On

Namespace DAL.Silos.TaxDependentProvider
  ''' <summary>
  ''' Extension of TaxDependentProvider data columns corresponding to SQL tables
  ''' </summary>
  Public Module Fields


    ''' <summary>
    ''' CacheItem.ApplyLinq compares this column with the user's permitted client IDs. A row with a
    ''' null value in this column passes the row-security filter.
    ''' </summary>
    Public CLIENTID As String = "CLIENTID"
    Public HASADDRESSID As String = "HASADDRESSID"
    Public HASNOADDRESSID As String = "HASNOADDRESSID"
    Public HASPROFORMADATA As String = "HASPROFORMADATA"
    Public PROVIDERADDRESSID As String = "PROVIDERADDRESSID"
    Public PROVIDERFULLADDRESS As String = "PROVIDERFULLADDRESS"
    Public PROVIDERNAME As String = "PROVIDERNAME"
    Public PROVIDERREF As String = "PROVIDERREF"
    Public PROVIDERTYPEID As String = "PROVIDERTYPEID"
    Public TAXDEPENDENTPROVIDERFULLNAME As String = "TAXDEPENDENTPROVIDERFULLNAME"
    Public TAXDEPENDENTPROVIDERID As String = "TAXDEPENDENTPROVIDERID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
    Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
    Public TSJTYPEID As String = "TSJTYPEID"
    Public DEFAULTCURRENCYID As String = "DEFAULTCURRENCYID"
    Public INCLSPOUSE_ISNO As String = "INCLSPOUSE_ISNO"

  End Module

End Namespace
