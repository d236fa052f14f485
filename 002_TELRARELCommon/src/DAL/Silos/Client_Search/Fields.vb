Namespace DAL.Silos.Client_Search
''' <summary>
''' Column names read from usp_GetClient_Search rows.
''' </summary>
Public Module Fields
    ''' <summary>
    ''' ApplyLinq matches this column against the requested ClientID and, when a WebUID is given,
    ''' against that user's RowSecurity client list.
    ''' </summary>
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public CLIENTREF As String = "CLIENTREF"
    Public EMAILADDRESS As String = "EMAILADDRESS"
    ''' <summary>
    ''' Read by ApplyLinq only when the caller asks for active clients.
    ''' </summary>
    Public ISACTIVE As String = "ISACTIVE"
    Public OFFICENAME As String = "OFFICENAME"
    Public TAXCONTACTUSERDISPLAYNAME As String = "TAXCONTACTUSERDISPLAYNAME"
End Module
End Namespace
