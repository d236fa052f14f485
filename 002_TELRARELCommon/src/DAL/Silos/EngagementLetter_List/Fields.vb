' Column names for reading rows of this silo's result table. CacheItem.ApplyLinq reads ADMINUID,
' CLIENTID and TAXCONTACTUID with these names when it filters MasterData. They are public fields,
' not constants, so an assignment anywhere changes the name every later lookup uses.
Imports TELRAREL.Common.DAL.Framework

Namespace DAL.Silos.EngagementLetter_List

'Holds Property field names for the public members(s) of the this silo's CacheItem object
Public Module Fields

    ''' <summary>
    ''' Read as a nullable integer when rows are matched against the AdminUID filter.
    ''' </summary>
    Public ADMINUID As String = "ADMINUID"
    Public ADMINUSERDISPLAYNAME As String = "ADMINUSERDISPLAYNAME"
    Public CALENDARYEAR As String = "CALENDARYEAR"
    Public CLIENTEMAILADDRESS As String = "CLIENTEMAILADDRESS"
    ''' <summary>
    ''' Read as a nullable integer when rows are matched against the ClientID filter.
    ''' </summary>
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public CLIENTREF As String = "CLIENTREF"
    Public ENGAGEMENTLETTERID As String = "ENGAGEMENTLETTERID"
    Public ENGAGEMENTLETTERSTATUSNAME As String = "ENGAGEMENTLETTERSTATUSNAME"
    Public FILTERENGAGEMENTLETTERSTATUSID As String = "FILTERENGAGEMENTLETTERSTATUSID"
    Public ISNOTREADYTOSEND As String = "ISNOTREADYTOSEND"
    Public ISNOTREQUIRED As String = "ISNOTREQUIRED"
    Public ISREADYTOSEND As String = "ISREADYTOSEND"
    Public ISREQUIRED As String = "ISREQUIRED"
    Public ISSENDABLE As String = "ISSENDABLE"
    Public OFFICEID As String = "OFFICEID"
    Public READYTOSENDTEXT As String = "READYTOSENDTEXT"
    Public SENTTEXT As String = "SENTTEXT"
    Public TAXCONTACTEMAILADDRESS As String = "TAXCONTACTEMAILADDRESS"
    Public TAXCONTACTISACTIVE As String = "TAXCONTACTISACTIVE"
    ''' <summary>
    ''' Read as a nullable integer when rows are matched against the TaxContactUID filter.
    ''' </summary>
    Public TAXCONTACTUID As String = "TAXCONTACTUID"
    Public TAXCONTACTUSERDISPLAYNAME As String = "TAXCONTACTUSERDISPLAYNAME"
    Public TOTALCLIENTFULLPRICETEXT As String = "TOTALCLIENTFULLPRICETEXT"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public VALIDCLIENTPRICETEXT As String = "VALIDCLIENTPRICETEXT"
    Public CURRENCYCODE As String = "CURRENCYCODE"
    Public ISSENT As String = "ISSENT"
    Public ISACCEPTABLE As String = "ISACCEPTABLE"
    Public ISTERMSSENT As String = "ISTERMSSENT"
    Public TERMSSENTDATETIME As String = "TERMSSENTDATETIME"

End Module

End Namespace
