' Public string fields, one per column name, each holding exactly the text of its own member name.
Namespace DAL.Silos.TaxPFIC_List
Public Module Fields
    Public ACCOUNTREF As String = "ACCOUNTREF"
    Public PFICNAME As String = "PFICNAME"
    Public TAXPFICID As String = "TAXPFICID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public COUNTRYNAME As String = "COUNTRYNAME"
    Public TSJTYPENAME As String = "TSJTYPENAME"
    Public CURRENCYCODE As String = "CURRENCYCODE"
    Public QUESTIONSTATUSNAME As String = "QUESTIONSTATUSNAME"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
End Module
End Namespace
