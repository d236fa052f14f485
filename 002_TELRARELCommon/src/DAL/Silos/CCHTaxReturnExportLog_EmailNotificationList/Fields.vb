' Holds the column names of the email-notification result set, each string equal to its field's
' own name. They are public variables rather than constants, so any code can reassign them.
Namespace DAL.Silos.CCHTaxReturnExportLog_EmailNotificationList
Public Module Fields
    Public CLIENTNAME As String = "CLIENTNAME"
    Public CLIENTREF As String = "CLIENTREF"
    Public EXPORTRECIPENTEMAILADDRESS As String = "EXPORTRECIPENTEMAILADDRESS"
    Public EXPORTRECIPIENTNAME As String = "EXPORTRECIPIENTNAME"
    Public READYTOSENDTOCCHBYUID As String = "READYTOSENDTOCCHBYUID"
    Public CCHRETURNID As String = "CCHRETURNID"
    Public CCHEXPORTSTATUSID As String = "CCHEXPORTSTATUSID"
    Public CCHEXPORTSTATUSNAME As String = "CCHEXPORTSTATUSNAME"
    Public HTMLERRORMESSAGE As String = "HTMLERRORMESSAGE"
    Public HTMLWARNINGMESSAGE As String = "HTMLWARNINGMESSAGE"
End Module
End Namespace
