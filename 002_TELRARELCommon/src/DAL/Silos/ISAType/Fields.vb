' Column name constants used to read ISAType result rows by field.
Namespace DAL.Silos.ISAType

	Public Module Fields
		Public ISATYPEID As String = "ISATYPEID"
		Public ISATYPENAME As String = "ISATYPENAME"
		Public ISCASH As String = "ISCASH"
	End Module
End Namespace
