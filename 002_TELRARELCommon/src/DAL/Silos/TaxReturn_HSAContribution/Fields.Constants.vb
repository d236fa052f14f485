' Column-name constants for the tax-return HSA contribution result set, used to read DataRow
' fields by name. CLIENTID is the column ApplyLinq filters on.
Namespace DAL.Silos.TaxReturn_HSAContribution

	Public Module Fields

		''' <summary>
		''' Public fields rather than Const, so these values can be reassigned at run time.
		''' </summary>
		Public CLIENTID As String = "CLIENTID"
		Public HSACONTRIBUTIONAMT As String = "HSACONTRIBUTIONAMT"
		Public HSACONTRIBUTIONYNANSWERID As String = "HSACONTRIBUTIONYNANSWERID"
		Public HSACOVERAGETYPEID As String = "HSACOVERAGETYPEID"
		Public TAXRETURNID As String = "TAXRETURNID"
		Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
		Public TAXYEAR As String = "TAXYEAR"
		Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
		Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
		Public WINSCREENID As String = "WINSCREENID"
		Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
		Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
	End Module

End Namespace
