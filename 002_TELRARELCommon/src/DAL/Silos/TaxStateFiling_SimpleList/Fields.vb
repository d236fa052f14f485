' Column names of the TaxStateFiling_SimpleList result table, used to read row fields such as
' CLIENTID during row security filtering.
Namespace DAL.Silos.TaxStateFiling_SimpleList
Public Module Fields

    '-- Read Only Fields

    Public CLIENTID As String = "CLIENTID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TAXSTATEFILINGFULLNAME As String = "TAXSTATEFILINGFULLNAME"
    Public TAXSTATEFILINGID As String = "TAXSTATEFILINGID"
    Public TSJTYPENAME As String = "TSJTYPENAME"
    Public USSTATENAME As String = "USSTATENAME"

End Module
End Namespace
