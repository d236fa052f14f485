' Column names for LivedWith rows; LIVEDWITHID keys ApplyLinq's row filter.
Namespace DAL.Silos.LivedWith
    Public Module Fields
		Public ISPARTYEAR As String = "ISPARTYEAR"
		Public LIVEDWITHID As String = "LIVEDWITHID"
		Public LIVEDWITHNAME As String = "LIVEDWITHNAME"
	End Module
End Namespace
