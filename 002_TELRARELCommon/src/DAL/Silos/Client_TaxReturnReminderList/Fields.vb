Namespace DAL.Silos.Client_TaxReturnReminderList
''' <summary>
''' Column names read from usp_GetClient_TaxReturnReminderList rows.
''' </summary>
Public Module Fields
    ''' <summary>
    ''' This is the only column ApplyLinq filters on. With a WebUID, a row that has a CLIENTID is
    ''' kept only if that ID is in the user's RowSecurity client list; a row with a null CLIENTID is
    ''' always kept.
    ''' </summary>
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public COMPANYNAME As String = "COMPANYNAME"
    Public EMAILADDRESS As String = "EMAILADDRESS"
    Public EMAILREMOTESERVERID As String = "EMAILREMOTESERVERID"
    Public FIRSTNAME As String = "FIRSTNAME"
    Public ISEUSTSERVICELINE As String = "ISEUSTSERVICELINE"
    Public OFFICEPHONENO As String = "OFFICEPHONENO"
    Public REPLYTODISPLAYNAME As String = "REPLYTODISPLAYNAME"
    Public REPLYTOEMAILADDRESS As String = "REPLYTOEMAILADDRESS"
    Public WORKFLOWTYPENAME As String = "WORKFLOWTYPENAME"
End Module
End Namespace
