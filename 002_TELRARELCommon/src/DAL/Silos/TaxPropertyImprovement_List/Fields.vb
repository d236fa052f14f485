Namespace DAL.Silos.TaxPropertyImprovement_List
''' <summary>
''' The fields referenced in this code.  Used to get round field name misspellings.
''' </summary>
''' <remarks>These are currently grouped by tables for clarity and easier maintenance.</remarks>
Public Module Fields

    ''' <summary>
    ''' Each value must name a stored procedure result column; a mismatch appears only at run time,
    ''' when a row lookup by that name fails.
    ''' </summary>
    Public CLIENTID As String = "CLIENTID"
    Public COMPOSITEIMPROVEMENTTYPENAME As String = "COMPOSITEIMPROVEMENTTYPENAME"
    Public CURRENCYCODE As String = "CURRENCYCODE"
    Public IMPROVEMENTAMT As String = "IMPROVEMENTAMT"
    Public PROPERTYSHORTADDRESS As String = "PROPERTYSHORTADDRESS"
    Public TAXPROPERTYID As String = "TAXPROPERTYID"
    Public TAXPROPERTYIMPROVEMENTID As String = "TAXPROPERTYIMPROVEMENTID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public USDIMPROVEMENTAMT As String = "USDIMPROVEMENTAMT"
    Public QUESTIONSTATUSNAME As String = "QUESTIONSTATUSNAME"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public COMPOSITEIMPROVEMENTEXCHANGERATEDATETEXT As String = "COMPOSITEIMPROVEMENTEXCHANGERATEDATETEXT"

End Module
End Namespace
