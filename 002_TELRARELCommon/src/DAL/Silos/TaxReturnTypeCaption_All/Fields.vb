' Column names of the TaxReturnTypeCaption_All table, one string per column and each equal to its
' field name, used to read DataRow values by name, for example in CacheItem.ApplyLinq.
Namespace DAL.Silos.TaxReturnTypeCaption_All
Public Module Fields

		Public CAPTIONID As String = "CAPTIONID"
		''' <summary>
		''' ApplyLinq reads this column, together with the screen, question and status ID columns,
		''' as Integer?, so these may hold DBNull.
		''' </summary>
		Public TAXRETURNTYPECAPTIONID As String = "TAXRETURNTYPECAPTIONID"
		Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
		Public COLUMNNAME As String = "COLUMNNAME"
		Public SCREENID As String = "SCREENID"
		Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
		Public SCREENFULLCAPTION As String = "SCREENFULLCAPTION"
		Public SHORTCAPTION As String = "SHORTCAPTION"
		''' <summary>
		''' Read as a non-nullable Boolean whenever the matching filter is True, so every row needs
		''' a value then; ISNOTMASTERCAPTION is read the same way.
		''' </summary>
		Public ISNOTEXTRALABEL As String = "ISNOTEXTRALABEL"
		Public CAPTION As String = "CAPTION"
		Public TAXRETURNTYPEFULLNAME As String = "TAXRETURNTYPEFULLNAME"
		Public MASTERCAPTION As String = "MASTERCAPTION"
		Public QUESTIONID As String = "QUESTIONID"
		Public QUESTIONTEXT As String = "QUESTIONTEXT"
		Public CCHEXPORTQUESTIONINFOSTATUSID As String = "CCHEXPORTQUESTIONINFOSTATUSID"
		Public CCHIMPORTQUESTIONINFOSTATUSID As String = "CCHIMPORTQUESTIONINFOSTATUSID"
		Public COPYQUESTIONINFOSTATUSID As String = "COPYQUESTIONINFOSTATUSID"
		Public INTERNALNOTES As String = "INTERNALNOTES"
		Public CCHEXPORTQUESTIONINFOSTATUSNAME As String = "CCHEXPORTQUESTIONINFOSTATUSNAME"
		Public CCHIMPORTQUESTIONINFOSTATUSNAME As String = "CCHIMPORTQUESTIONINFOSTATUSNAME"
		Public COPYQUESTIONINFOSTATUSNAME As String = "COPYQUESTIONINFOSTATUSNAME"
		Public SHORTINTERNALNOTES As String = "SHORTINTERNALNOTES"
		Public ISNOTMASTERCAPTION As String = "ISNOTMASTERCAPTION"
		Public HELPTEXTID As String = "HELPTEXTID"
		Public HASSCREENCONTROLID As String = "HASSCREENCONTROLID"
	Public HASHELPTEXTID As String = "HASHELPTEXTID"

End Module
End Namespace
