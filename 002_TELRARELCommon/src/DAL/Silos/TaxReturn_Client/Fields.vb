' Column names used to read the tax return client result set, such as CLIENTID in the row filter
' of CacheItem.ApplyLinq. Each value equals its member name. The members are public fields rather
' than constants, so an assignment anywhere changes the name that every caller looks up.
Namespace DAL.Silos.TaxReturn_Client
    Public Module Fields
        Public BIRTHDATE As String = "BIRTHDATE"
        Public CLIENTID As String = "CLIENTID"
        Public FIRSTNAME As String = "FIRSTNAME"
        Public LASTNAME As String = "LASTNAME"
        Public MIDDLENAME As String = "MIDDLENAME"
        Public OCCUPATION As String = "OCCUPATION"
        Public SEXID As String = "SEXID"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public TAXYEAR As String = "TAXYEAR"
        Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
        Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
        Public WINSCREENID As String = "WINSCREENID"
        Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
        Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
        Public HASPROFORMADATA As String = "HASPROFORMADATA"
        Public ISPLACEHOLDERSOCIALSECURITYNO As String = "ISPLACEHOLDERSOCIALSECURITYNO"
        Public COMPOSITESOCIALSECURITYNO As String = "COMPOSITESOCIALSECURITYNO"
        Public EMAILADDRESS As String = "EMAILADDRESS"
        Public PHONECODECOUNTRYID As String = "PHONECODECOUNTRYID"
        Public PHONENO As String = "PHONENO"
    End Module
End Namespace
