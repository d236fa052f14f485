' Column-name constants for the TaxReturn_BFR result set, each holding its own name as text, so
' DataRow columns can be read without literal strings. CacheItem.ApplyLinq reads CLIENTID from
' here to match cached rows against the clients a user may see.
Namespace DAL.Silos.TaxReturn_BFR
Public Module Fields
    Public BFRYNANSWERID As String = "BFRYNANSWERID"
    Public CLIENTID As String = "CLIENTID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public FEIE_ISYES As String = "FEIE_ISYES"
    Public TAXYEAR As String = "TAXYEAR"
    Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
    Public SPOUSEBFRYNANSWERID As String = "SPOUSEBFRYNANSWERID"
    Public INCLSPOUSE_ISNO As String = "INCLSPOUSE_ISNO"
    Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
    Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
    Public VERSIONNO As String = "VERSIONNO"
    Public WINSCREENID As String = "WINSCREENID"
    Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
    Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
    Public HASPROFORMADATA As String = "HASPROFORMADATA"
    Public SPOUSEFEIE_ISYES As String = "SPOUSEFEIE_ISYES"
End Module
End Namespace
