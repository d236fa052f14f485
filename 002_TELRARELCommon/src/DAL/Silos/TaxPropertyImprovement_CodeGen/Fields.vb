Namespace DAL.Silos.TaxPropertyImprovement_CodeGen


    ''' <summary>
    ''' ApplyLinq reads TAXPROPERTYID to filter cached rows by property.
    ''' </summary>
    Public Module Fields

        ''' <summary>
        ''' TAXPROPERTYID, TAXRETURNID and USDIMPROVEMENTAMT hold the same strings as the
        ''' TaxPropertyImprovement module's fields of those names, but they are separate variables
        ''' in another namespace, so callers must pick which module they reference.
        ''' </summary>
        Public IMPROVEMENTDATEUSTEXT As String = "IMPROVEMENTDATEUSTEXT"
        Public TAXPROPERTYID As String = "TAXPROPERTYID"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public USDIMPROVEMENTAMT As String = "USDIMPROVEMENTAMT"

        Public COMPOSITECCHIMPROVEMENTTYPENAME As String = "COMPOSITECCHIMPROVEMENTTYPENAME"
        Public ISAPPLIANCEORFURNITURES As String = "ISAPPLIANCEORFURNITURES"

    End Module


End Namespace
