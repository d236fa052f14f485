' Holds the column names of the correspondence-address result table as module-level strings, so
' row lookups such as the CLIENTID filter in CacheItem.ApplyLinq use one shared name rather than
' repeated literals.
Namespace DAL.Silos.TaxReturn_CorrespondenceAddress

	Public Module Fields
		''' <summary>
		''' ApplyLinq checks this column against the user's allowed client list; rows with a null
		''' value here pass the filter.
		''' </summary>
		Public CLIENTID As String = "CLIENTID"
		Public CORRESPONDENCECOUNTRYID As String = "CORRESPONDENCECOUNTRYID"
		Public CORRESPONDENCECOUNTY As String = "CORRESPONDENCECOUNTY"
		Public CORRESPONDENCEPOSTCODE As String = "CORRESPONDENCEPOSTCODE"
		Public CORRESPONDENCETOWN As String = "CORRESPONDENCETOWN"
		Public TAXRETURNID As String = "TAXRETURNID"
		Public CORRESPONDENCEUSSTATEID As String = "CORRESPONDENCEUSSTATEID"
		Public TAXYEAR As String = "TAXYEAR"
		Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
		Public CORRESPONDENCEADDRESSYNANSWERID As String = "CORRESPONDENCEADDRESSYNANSWERID"
		Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
		Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
		Public WINSCREENID As String = "WINSCREENID"
		Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
        Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
        Public CORRESPONDENCESTREETADDRESS As String = "CORRESPONDENCESTREETADDRESS"
        Public CORRESPONDENCEAPARTMENTNO As String = "CORRESPONDENCEAPARTMENTNO"
    End Module

End Namespace
