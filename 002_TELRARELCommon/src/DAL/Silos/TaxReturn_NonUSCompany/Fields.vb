' Names the columns of the non-US company tax-return result set, so rows are read through these
' names, as CacheItem does with CLIENTID when it filters.
Namespace DAL.Silos.TaxReturn_NonUSCompany

   Public Module Fields

      ''' <summary>
      ''' These are public mutable fields rather than constants, so reassigning one changes the
      ''' column that every reader looks up.
      ''' </summary>
      Public CLIENTID As String = "CLIENTID"
      Public NONUSCOMPANYNOTES As String = "NONUSCOMPANYNOTES"
      Public NONUSCOMPANYYNANSWERID As String = "NONUSCOMPANYYNANSWERID"
      Public TAXRETURNID As String = "TAXRETURNID"
      Public TAXYEAR As String = "TAXYEAR"
      Public TAXRETURNTYPEID As String = "TAXRETURNTYPEID"
      Public NONUSCOMPANY10PERCENTYNANSWERID As String = "NONUSCOMPANY10PERCENTYNANSWERID"
      Public NONUSCOMPANY50PERCENTYNANSWERID As String = "NONUSCOMPANY50PERCENTYNANSWERID"
      Public NONUSCOMPANYACQUIREDTHISYEARYNANSWERID As String = "NONUSCOMPANYACQUIREDTHISYEARYNANSWERID"
      Public NONUSCOMPANYFAMILYACQUIREDTHISYEARYNANSWERID As String = "NONUSCOMPANYFAMILYACQUIREDTHISYEARYNANSWERID"
      Public NONUSCOMPANYFAMILYPERCENTID As String = "NONUSCOMPANYFAMILYPERCENTID"
      Public NONUSCOMPANYFAMILYYNANSWERID As String = "NONUSCOMPANYFAMILYYNANSWERID"
      Public HASTAXCOMPANY As String = "HASTAXCOMPANY"
      Public ISNOTVALIDNATIONALITY As String = "ISNOTVALIDNATIONALITY"
      Public TAXRETURNSTATUSID_ISFINAL As String = "TAXRETURNSTATUSID_ISFINAL"
      Public WINSCREENID As String = "WINSCREENID"
      Public TAXRETURNSTATUSID_ISNOTOPEN As String = "TAXRETURNSTATUSID_ISNOTOPEN"
      Public VERSIONNO As String = "VERSIONNO"
      Public TAXRETURNFULLNAME As String = "TAXRETURNFULLNAME"
      Public NONUSCOMPANYQUESTIONNAIREYNANSWERID As String = "NONUSCOMPANYQUESTIONNAIREYNANSWERID"

   End Module

End Namespace
