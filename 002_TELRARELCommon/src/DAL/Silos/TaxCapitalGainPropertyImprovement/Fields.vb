' Column names used to read the improvement silo's DataRows, kept as module-level strings so the
' lookups share one spelling. CLIENTID is the column that ApplyLinq checks against the user's
' allowed clients.
Namespace DAL.Silos.TaxCapitalGainPropertyImprovement
    Public Module Fields
        Public CURRENCYID As String = "CURRENCYID"
        Public IMPROVEMENTAMT As String = "IMPROVEMENTAMT"
        Public IMPROVEMENTDATE As String = "IMPROVEMENTDATE"
        Public IMPROVEMENTTYPEID As String = "IMPROVEMENTTYPEID"
        Public OTHERIMPROVEMENTTEXT As String = "OTHERIMPROVEMENTTEXT"
        Public TAXCAPITALGAINPROPERTYID As String = "TAXCAPITALGAINPROPERTYID"
        Public TAXCAPITALGAINPROPERTYIMPROVEMENTID As String = "TAXCAPITALGAINPROPERTYIMPROVEMENTID"
        Public CLIENTID As String = "CLIENTID"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public USDIMPROVEMENTAMT As String = "USDIMPROVEMENTAMT"
        Public PROPERTYIMPROVEMENTFULLNAME As String = "PROPERTYIMPROVEMENTFULLNAME"
        Public PROPERTYSHORTADDRESS As String = "PROPERTYSHORTADDRESS"
        Public COMPOSITEIMPROVEMENTEXCHANGERATEDATETEXT As String = "COMPOSITEIMPROVEMENTEXCHANGERATEDATETEXT"
    End Module
End Namespace
