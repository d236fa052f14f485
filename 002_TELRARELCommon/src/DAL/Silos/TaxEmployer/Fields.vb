''' <summary>
''' Fields List for TaxEmployer
''' </summary>
Namespace DAL.Silos.TaxEmployer
  ''' <summary>
  ''' Column-name strings for TaxEmployer result rows; each value equals its member name, so code
  ''' reads DataRow columns by these names.
  ''' </summary>
  Public Module Fields
    Public EMPLOYERADDRESSID As String = "EMPLOYERADDRESSID"
    Public EMPLOYERNAME As String = "EMPLOYERNAME"
    Public EMPLOYMENTENDDATE As String = "EMPLOYMENTENDDATE"
    Public EMPLOYMENTSTARTDATE As String = "EMPLOYMENTSTARTDATE"
    ''' <summary>
    ''' Key column of the result set; the cache item carries the matching key in its TaxEmployerID
    ''' property.
    ''' </summary>
    Public TAXEMPLOYERID As String = "TAXEMPLOYERID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public EMPLOYERFULLADDRESS As String = "EMPLOYERFULLADDRESS"
    ''' <summary>
    ''' CacheItem.ApplyLinq filters on this column; a row whose value is null stays visible to every
    ''' user.
    ''' </summary>
    Public CLIENTID As String = "CLIENTID"
    Public TSJTYPEID As String = "TSJTYPEID"
    Public INCLSPOUSE_ISNO As String = "INCLSPOUSE_ISNO"
    Public VERSIONNO As String = "VERSIONNO"
    Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
    Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
    Public HASADDRESSID As String = "HASADDRESSID"
    Public HASNOADDRESSID As String = "HASNOADDRESSID"
    Public USDINCOMEAMT As String = "USDINCOMEAMT"
    Public USDTAXAMT As String = "USDTAXAMT"
    Public WORKINGDAYS As String = "WORKINGDAYS"
    Public DEFAULTCURRENCYID As String = "DEFAULTCURRENCYID"
    Public EMPLOYERTYPEID As String = "EMPLOYERTYPEID"
    Public OTHEREMPLOYERTYPENAME As String = "OTHEREMPLOYERTYPENAME"
    Public HASPROFORMADATA As String = "HASPROFORMADATA"
    Public HASNOPROFORMADATA As String = "HASNOPROFORMADATA"

  End Module
End Namespace
