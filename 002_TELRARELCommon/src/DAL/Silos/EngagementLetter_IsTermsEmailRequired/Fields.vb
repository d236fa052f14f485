' Names the result columns of the terms email procedure, so code reading MasterData rows can index
' them by these names instead of literal strings.
Namespace DAL.Silos.EngagementLetter_IsTermsEmailRequired
Public Module Fields
    ''' <summary>
    ''' These are public fields, not constants, so any code can reassign them and change every
    ''' lookup that uses them.
    ''' </summary>
    Public CLIENTNAME As String = "CLIENTNAME"
    Public COMPANYNAME As String = "COMPANYNAME"
    Public EMAILADDRESS As String = "EMAILADDRESS"
    Public ENGAGEMENTLETTERID As String = "ENGAGEMENTLETTERID"
    Public FIRSTNAME As String = "FIRSTNAME"
    Public OFFICEPHONENO As String = "OFFICEPHONENO"
    Public REPLYTODISPLAYNAME As String = "REPLYTODISPLAYNAME"
    Public REPLYTOEMAILADDRESS As String = "REPLYTOEMAILADDRESS"
    Public WORKFLOWTYPENAME As String = "WORKFLOWTYPENAME"
    Public OFFICENAME As String = "OFFICENAME"
    Public OFFICEID As String = "OFFICEID"
    Public ENGAGEMENTLETTERTERMSEMAILTEXT As String = "ENGAGEMENTLETTERTERMSEMAILTEXT"
    Public ENGAGEMENTLETTERTERMSINFOTEXT As String = "ENGAGEMENTLETTERTERMSINFOTEXT"
    Public ENGAGEMENTLETTERTERMSTEXT As String = "ENGAGEMENTLETTERTERMSTEXT"
End Module
End Namespace
