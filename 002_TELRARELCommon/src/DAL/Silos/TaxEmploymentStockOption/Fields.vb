' Names the columns of stock-option MasterData rows. Each value is spelled exactly like its member
' name and is used as the key for DataRow.Field lookups.
Namespace DAL.Silos.TaxEmploymentStockOption
Public Module Fields
    ''' <summary>
    ''' This is the column that CacheItem.ApplyLinq filters on for row security. A null value in it
    ''' keeps the row visible.
    ''' </summary>
    Public CLIENTID As String = "CLIENTID"
    Public COMPENSATIONTYPEID As String = "COMPENSATIONTYPEID"
    Public CURRENCYID As String = "CURRENCYID"
    Public EMPLOYERNAME As String = "EMPLOYERNAME"
    Public EXERCISEDATE As String = "EXERCISEDATE"
    Public EXERCISEPRICE As String = "EXERCISEPRICE"
    Public GRANTDATE As String = "GRANTDATE"
    Public GRANTPRICE As String = "GRANTPRICE"
    Public OTHERCOMPENSATIONTYPENAME As String = "OTHERCOMPENSATIONTYPENAME"
    Public TAXEMPLOYERID As String = "TAXEMPLOYERID"
    Public TAXEMPLOYMENTSTOCKOPTIONID As String = "TAXEMPLOYMENTSTOCKOPTIONID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
    Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
    Public TAXEMPLOYMENTSTOCKOPTIONFULLNAME As String = "TAXEMPLOYMENTSTOCKOPTIONFULLNAME"
    Public ISOTHER As String = "ISOTHER"
    Public NOOFSHARES As String = "NOOFSHARES"
    Public VESTDATE As String = "VESTDATE"
    Public ISNOTRESTRICTEDSTOCKUNITS As String = "ISNOTRESTRICTEDSTOCKUNITS"
    Public USDEXERCISEPRICE As String = "USDEXERCISEPRICE"
    Public USDGRANTPRICE As String = "USDGRANTPRICE"
    Public COMPOSITEEXERCISEEXCHANGERATEDATETEXT As String = "COMPOSITEEXERCISEEXCHANGERATEDATETEXT"
    Public COMPOSITEGRANTEXCHANGERATEDATETEXT As String = "COMPOSITEGRANTEXCHANGERATEDATETEXT"
End Module
End Namespace
