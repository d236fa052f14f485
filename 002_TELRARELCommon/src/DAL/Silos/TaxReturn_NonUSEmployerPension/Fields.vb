' Names the columns of the non-US employer pension result table as string fields, so code such as
' ApplyLinq's CLIENTID filter refers to them by name. They are public module fields, not
' constants, so any code can reassign them at run time.
Namespace DAL.Silos.TaxReturn_NonUSEmployerPension
	
	Public Module Fields
    
        Public CLIENTID As String = "CLIENTID",
             NONUSEMPLOYERPENSIONNOTES As String = "NONUSEMPLOYERPENSIONNOTES",
             NONUSEMPLOYERPENSIONYNANSWERID As String = "NONUSEMPLOYERPENSIONYNANSWERID",
             TAXRETURNID As String = "TAXRETURNID",
             TAXYEAR As String = "TAXYEAR",
             TAXRETURNTYPEID As String = "TAXRETURNTYPEID",
             ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY",
             TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL",
             VERSIONNO As String = "VERSIONNO",
             WINSCREENID As String = "WINSCREENID",
             TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN",
             TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME",
             NONUSEMPLOYERPENSIONCONTRIBUTIONTYPEID As String = "NONUSEMPLOYERPENSIONCONTRIBUTIONTYPEID"
        
    End Module
    
End Namespace
