Namespace DAL.Silos.TaxPropertyImprovement

    ''' <summary>
    ''' Column names in the result set, read with row.Field.
    ''' </summary>
    Public Module Fields

        ''' <summary>
        ''' Each value spells its own field name exactly, and the string rather than the identifier
        ''' must match the result-set column, so changing one without the other makes the read by
        ''' name miss the column.
        ''' </summary>
        Public CURRENCYID As String = "CURRENCYID"
        Public IMPROVEMENTAMT As String = "IMPROVEMENTAMT"
        Public IMPROVEMENTDATE As String = "IMPROVEMENTDATE"
        Public IMPROVEMENTTYPEID As String = "IMPROVEMENTTYPEID"
        Public ISACTIVE As String = "ISACTIVE"
        Public OTHERIMPROVEMENTTEXT As String = "OTHERIMPROVEMENTTEXT"
        Public TAXPROPERTYID As String = "TAXPROPERTYID"
        Public TAXPROPERTYIMPROVEMENTID As String = "TAXPROPERTYIMPROVEMENTID"
        Public USDIMPROVEMENTAMT As String = "USDIMPROVEMENTAMT"

        ''' <summary>
        ''' ApplyLinq filters on CLIENTID against the user's row-security client IDs.
        ''' </summary>
        Public CLIENTID As String = "CLIENTID"
        ''' <summary>
        ''' These names follow the same rule as those above: each string must match a column the
        ''' query returns, or the lookup by name will not find it.
        ''' </summary>
        Public HASPROFORMADATA As String = "HASPROFORMADATA"
        Public PROPERTYIMPROVEMENTFULLNAME As String = "PROPERTYIMPROVEMENTFULLNAME"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public PROPERTYSHORTADDRESS As String = "PROPERTYSHORTADDRESS"
        Public COMPOSITEIMPROVEMENTEXCHANGERATEDATETEXT As String = "COMPOSITEIMPROVEMENTEXCHANGERATEDATETEXT"

    End Module

End Namespace
