' Holds the column names of the Client result set as strings, so that row lookups share one
' spelling instead of literals. One example is the CLIENTID filter in CacheItem.ApplyLinq. Each
' value equals its member name.
Namespace DAL.Silos.Client

Public Module Fields
    ''' <summary>
    ''' These are Public fields, not constants, so any code can reassign one, and every lookup
    ''' through it then follows the new value.
    ''' </summary>
    Public ADMINUID As String = "ADMINUID"
    Public AFFILIATIONID As String = "AFFILIATIONID"
    Public BIRTHDATE As String = "BIRTHDATE"
    Public CCHRESPONSETEXT As String = "CCHRESPONSETEXT"
    Public CLIENTEXPORTSTATUSID_ISDUPLICATESSN As String = "CLIENTEXPORTSTATUSID_ISDUPLICATESSN"
    Public CLIENTEXPORTSTATUSID_ISNOTVERIFIED As String = "CLIENTEXPORTSTATUSID_ISNOTVERIFIED"
    Public CLIENTEXPORTSTATUSNAME As String = "CLIENTEXPORTSTATUSNAME"
    ''' <summary>
    ''' ApplyLinq reads this column with Field(Of Integer?), which throws InvalidCastException if
    ''' the column holds a non-integer type.
    ''' </summary>
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTREF As String = "CLIENTREF"
    Public CORRESPONDENCEFULLADDRESS As String = "CORRESPONDENCEFULLADDRESS"
    Public CURRENTCOUNTRYID As String = "CURRENTCOUNTRYID"
    Public FIRSTNAME As String = "FIRSTNAME"
    Public HASNAMEMISMATCH As String = "HASNAMEMISMATCH"
    Public ISACTIVE As String = "ISACTIVE"
    Public ISNOTCCHFAILURE As String = "ISNOTCCHFAILURE"
    Public ISREADYTOSENDTOCCH As String = "ISREADYTOSENDTOCCH"
    Public ISSENTTOCCH As String = "ISSENTTOCCH"
    Public ISTRAININGOFFICE As String = "ISTRAININGOFFICE"
    Public LASTCONFIRMEDTAXRETURNID As String = "LASTCONFIRMEDTAXRETURNID"
    Public LASTCONFIRMEDTAXYEAR As String = "LASTCONFIRMEDTAXYEAR"
    Public LASTNAME As String = "LASTNAME"
    Public MIDDLENAME As String = "MIDDLENAME"
    Public OCCUPATION As String = "OCCUPATION"
    Public OFFICEID As String = "OFFICEID"
    Public OFFICENAME As String = "OFFICENAME"
    Public PHONENO As String = "PHONENO"
    Public RESIDENTIALFULLADDRESS As String = "RESIDENTIALFULLADDRESS"
    Public SALESPERSONUID As String = "SALESPERSONUID"
    Public SENTTOCCHTEXT As String = "SENTTOCCHTEXT"
    Public TAXCONTACTUID As String = "TAXCONTACTUID"
    Public TAXRETURNOPENCOUNT As String = "TAXRETURNOPENCOUNT"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public HASUSER As String = "HASUSER"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public ISWEBUSER As String = "ISWEBUSER"
    Public PHONECODECOUNTRYID As String = "PHONECODECOUNTRYID"
    Public WORKFLOWTYPEID As String = "WORKFLOWTYPEID"
    Public HASTAXRETURNREMINDER As String = "HASTAXRETURNREMINDER"
    Public COMPANYNAME As String = "COMPANYNAME"
    Public SPOUSEEMAILADDRESS As String = "SPOUSEEMAILADDRESS"
    Public COMPOSITEEMAILADDRESS As String = "COMPOSITEEMAILADDRESS"
    Public COMPOSITESOCIALSECURITYNO As String = "COMPOSITESOCIALSECURITYNO"
    ''' <summary>
    ''' Entries are looked up by name, so their order here has no effect.
    ''' </summary>
    Public HASTWOFACTOR As String = "HASTWOFACTOR"

End Module

End Namespace
