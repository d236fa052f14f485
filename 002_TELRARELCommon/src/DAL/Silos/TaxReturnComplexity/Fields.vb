' Provides the upper-case column names used as string keys when reading fields of tax return
' complexity rows from returned data.
Namespace DAL.Silos.TaxReturnComplexity
	Public Module Fields
		Public CALCPROJECTCOMPLEXITYNAME As String = "CALCPROJECTCOMPLEXITYNAME"
		Public COMPLEXITYVALUE As String = "COMPLEXITYVALUE"
		Public OVERRIDEPROJECTCOMPLEXITYID As String = "OVERRIDEPROJECTCOMPLEXITYID"
		Public PROJECTCOMPLEXITYTYPENAME As String = "PROJECTCOMPLEXITYTYPENAME"
		Public TAXRETURNCOMPLEXITYID As String = "TAXRETURNCOMPLEXITYID"
		Public TAXRETURNID As String = "TAXRETURNID"
	End Module
End Namespace
