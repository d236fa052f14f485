Namespace DAL.Silos.TaxReturn_IsConsentEmailRequired
''' <summary>
''' Column names read from usp_GetTaxReturn_IsConsentEmailRequired rows.
''' </summary>
Public Module Fields
    ''' <summary>
    ''' Each value repeats its identifier's spelling. Because these are Public variables rather than
    ''' Const, a reassignment anywhere changes the name every reader uses.
    ''' </summary>
    Public CLIENTNAME As String = "CLIENTNAME"
    Public COMPANYNAME As String = "COMPANYNAME"
    Public EMAILADDRESS As String = "EMAILADDRESS"
    Public EMAILREMOTESERVERID As String = "EMAILREMOTESERVERID"
    Public FIRSTNAME As String = "FIRSTNAME"
    Public ISEUSTSERVICELINE As String = "ISEUSTSERVICELINE"
    Public OFFICEPHONENO As String = "OFFICEPHONENO"
    Public REPLYTODISPLAYNAME As String = "REPLYTODISPLAYNAME"
    Public REPLYTOEMAILADDRESS As String = "REPLYTOEMAILADDRESS"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TAXYEAR As String = "TAXYEAR"
    ''' <summary>
    ''' A new column needs a field whose string matches the procedure's result column. This module
    ''' does not check that the column exists.
    ''' </summary>
    Public WORKFLOWTYPENAME As String = "WORKFLOWTYPENAME"
End Module
End Namespace
