' Holds six field names as public module-level strings, each set to the exact text of its own
' member name.
Namespace DAL.Silos.TaxPropertyImprovement_SimpleList
''' <summary>
''' Module members can be referenced without the module name wherever this namespace is imported.
''' </summary>
Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public PROPERTYIMPROVEMENTFULLNAME As String = "PROPERTYIMPROVEMENTFULLNAME"
    Public TAXPROPERTYID As String = "TAXPROPERTYID"
    Public TAXPROPERTYIMPROVEMENTID As String = "TAXPROPERTYIMPROVEMENTID"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public TAXRETURNID As String = "TAXRETURNID"
End Module
End Namespace
