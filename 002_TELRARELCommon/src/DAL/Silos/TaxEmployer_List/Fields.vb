' Holds the column names of TaxEmployer_List result rows as module-level strings, so code reading
' MasterData can use these names instead of literals. The names above the headings match the
' procedure's columns, and the extended names below them are not produced by the procedure.
Namespace DAL.Silos.TaxEmployer_List
Public Module Fields
    Public EMPLOYERNAME As String = "EMPLOYERNAME"
    Public EMPLOYERSHORTADDRESS As String = "EMPLOYERSHORTADDRESS"
    Public EMPLOYMENTENDDATE As String = "EMPLOYMENTENDDATE"
    Public EMPLOYMENTSTARTDATE As String = "EMPLOYMENTSTARTDATE"
    Public TAXEMPLOYERID As String = "TAXEMPLOYERID"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TSJTYPENAME As String = "TSJTYPENAME"
    Public USDINCOMEAMT As String = "USDINCOMEAMT"
    Public USDTAXAMT As String = "USDTAXAMT"
    Public WORKINGDAYS As String = "WORKINGDAYS"

    '---------------------------------------------------------------
    'Concatenated foreign Key Fields
    '---------------------------------------------------------------

    '---------------------------------------------------------------
    'Extended Fields (Not in database or procedure)
    '---------------------------------------------------------------
    Public DEFAULTCURRENCYCODE As String = "DEFAULTCURRENCYCODE"
    Public COMPOSITEEMPLOYERTYPENAME As String = "COMPOSITEEMPLOYERTYPENAME"
    Public QUESTIONSTATUSNAME As String = "QUESTIONSTATUSNAME"

    ''' <summary>
    ''' Listed apart from the extended names above and, like them, not one of the procedure's
    ''' columns.
    ''' </summary>
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
End Module
End Namespace
