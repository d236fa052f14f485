' Each public string field holds exactly its own name, which gives callers one shared spelling for
' column keys. They are plain fields rather than Const, so their values are read at run time.
Namespace DAL.Silos.CCHClientExportLog_EmailNotificationList

    Public Module Fields

        Public CLIENTEXPORTSTATUSID As String = "CLIENTEXPORTSTATUSID"

        Public CLIENTID As String = "CLIENTID"

        Public CLIENTNAME As String = "CLIENTNAME"

        Public CLIENTREF As String = "CLIENTREF"

        Public EXPORTRECIPENTEMAILADDRESS As String = "EXPORTRECIPENTEMAILADDRESS"

        Public EXPORTRECIPIENTNAME As String = "EXPORTRECIPIENTNAME"

        Public READYTOSENDTOCCHBYUID As String = "READYTOSENDTOCCHBYUID"

        Public CLIENTEXPORTSTATUSNAME As String = "CLIENTEXPORTSTATUSNAME"

        Public HTMLERRORMESSAGE As String = "HTMLERRORMESSAGE"

    End Module

End Namespace
