' Column names used to read rows of this data set. Each value equals its member name.
Namespace DAL.Silos.TaxReturn_EducationExpense
Public Module Fields

#Region " Field Name "

	''' <summary>
	''' ApplyLinq reads this column and keeps a row only if its client ID is in the user's permitted
	''' list. A row whose client ID is null is always kept.
	''' </summary>
	Public CLIENTID As String = "CLIENTID"
	Public EDUCATIONEXPENSEYNANSWERID As String = "EDUCATIONEXPENSEYNANSWERID"
	Public TAXRETURNID As String = "TAXRETURNID"
	Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
	Public TAXYEAR As String = "TAXYEAR"
	Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
	Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
	Public WINSCREENID As String = "WINSCREENID"
	Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
	Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"

#End Region

End Module
End Namespace
