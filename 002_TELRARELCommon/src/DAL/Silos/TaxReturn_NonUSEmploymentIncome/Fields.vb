' Column names of the non-US employment income result table, held as reassignable public string
' fields. CLIENTID is the one CacheItem.ApplyLinq filters on.
Namespace DAL.Silos.TaxReturn_NonUSEmploymentIncome
	
	Public Module Fields
    
        Public CLIENTID As String = "CLIENTID",
             HASTAXEMPLOYMENT As String = "HASTAXEMPLOYMENT",
             HASTAXRETURNFILE_NONUSEMPLOYMENT As String = "HASTAXRETURNFILE_NONUSEMPLOYMENT",
             ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY",
             TAXRETURNID As String = "TAXRETURNID",
             TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL",
             TAXRETURNTYPEID As String = "TAXRETURNTYPEID",
             TAXYEAR As String = "TAXYEAR",
             WINSCREENID As String = "WINSCREENID",
             TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
        
    End Module
    
End Namespace
