' Names columns as string keys, each equal to its own field name, for looking up row values by
' name, as the API code does with another silo's Fields.COMPOSITEUSERNAME. They are Public fields,
' not Const, so code can reassign them at run time.
Namespace DAL.Silos.TaxSelfEmployment_NonUSList
    Public Module Fields
        Public BUSINESSSQFT As String = "BUSINESSSQFT"
        Public COUNTRYNAME As String = "COUNTRYNAME"
        Public HOMESQFT As String = "HOMESQFT"
        Public INCOME As String = "INCOME"
        Public LOCALTAX As String = "LOCALTAX"
        Public STARTDATE As String = "STARTDATE"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public TAXSELFEMPLOYMENTID As String = "TAXSELFEMPLOYMENTID"
        Public TSJTYPENAME As String = "TSJTYPENAME"
        Public SHORTADDRESS As String = "SHORTADDRESS"
        Public CURRENCYCODE As String = "CURRENCYCODE"
        Public EXPENSE_YNANSWERNAME As String = "EXPENSE_YNANSWERNAME"
        Public COMPOSITEBUSINESSACTIVITYNAME As String = "COMPOSITEBUSINESSACTIVITYNAME"
        Public COMPOSITEBUSINESSNAME As String = "COMPOSITEBUSINESSNAME"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
        Public QUESTIONSTATUSNAME As String = "QUESTIONSTATUSNAME"
    End Module
End Namespace
