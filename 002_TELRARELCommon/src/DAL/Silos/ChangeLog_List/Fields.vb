' Holds the column names of the ChangeLog_List result set as public module-level strings;
' ApplyLinq reads the ADDEDBYUID, CHANGELOGTYPEID and PROCROOTID columns through them, so each
' value must equal the column name the stored procedure returns.
Namespace DAL.Silos.ChangeLog_List
    Public Module Fields
        Public ADDEDBYUID As String = "ADDEDBYUID"
        Public ADDEDTEXT As String = "ADDEDTEXT"
        Public CHANGELOGID As String = "CHANGELOGID"
        Public CHANGELOGTYPEID As String = "CHANGELOGTYPEID"
        Public CHANGELOGTYPENAME As String = "CHANGELOGTYPENAME"
        Public ITEMNAME As String = "ITEMNAME"
        Public ITEMTYPENAME As String = "ITEMTYPENAME"
        Public PROCROOTID As String = "PROCROOTID"
        Public SHORTCHANGETEXT As String = "SHORTCHANGETEXT"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
        Public CLIENTID As String = "CLIENTID"
        Public FILEREFID As String = "FILEREFID"
        Public HASFILEREF As String = "HASFILEREF"
    End Module
End Namespace
