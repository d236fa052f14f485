' Names the columns of the pending pro-forma list as string fields shared across this silo.
Namespace DAL.Silos.TaxReturn_ProformaPendingList
Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTREF As String = "CLIENTREF"
    Public CLIENTSTATUSNAME As String = "CLIENTSTATUSNAME"
    Public DISPLAYNAME As String = "DISPLAYNAME"


    Public TAXRETURNID As String = "TAXRETURNID"
    Public TAXYEAR As String = "TAXYEAR"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public ADDEDDATETIME As String = "ADDEDDATETIME"
    ''' <summary>
    ''' CacheItem.ApplyLinq filters on CLIENTSTATUSID, TAXCONTACTUID, TAXYEAR and OFFICEID, so
    ''' renaming any of them changes which rows a view returns.
    ''' </summary>
    Public CLIENTSTATUSID As String = "CLIENTSTATUSID"
    Public TAXCONTACTUID As String = "TAXCONTACTUID"
    Public EMAILADDRESS As String = "EMAILADDRESS"

    ' The list of fields below is implicit and can be ignored
    Public OFFICEID As String = "OFFICEID"
    Public OFFICENAME As String = "OFFICENAME"
End Module
End Namespace
