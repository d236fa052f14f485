' Column names of the tax relationship table. ApplyLinq filters rows on TAXRELATIONSHIPID and
' ISNOTSPOUSE.
Namespace DAL.Silos.TaxRelationship

  Public Module Fields
    Public TAXRELATIONSHIPID As String = "TAXRELATIONSHIPID"
    Public TAXRELATIONSHIPNAME As String = "TAXRELATIONSHIPNAME"
    Public ISOTHER As String = "ISOTHER"
    Public ISNOTSPOUSE As String = "ISNOTSPOUSE"
  End Module

End Namespace
