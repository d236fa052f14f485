' Names of the columns read from HelpText_All result rows. ApplyLinq filters cached rows on
' HELPTEXTID, SCREENID and HASHELPTEXT.
Namespace DAL.Silos.HelpText_All

  Public Module Fields
    Public CAPTIONID As String = "CAPTIONID"
    Public COLUMNNAME As String = "COLUMNNAME"
    Public FILEREFID As String = "FILEREFID"
    Public HASFILEREFID As String = "HASFILEREFID"
    Public HELPTEXT As String = "HELPTEXT"
    Public HELPTEXTID As String = "HELPTEXTID"
    Public ISACTIVE As String = "ISACTIVE"
    Public SCREENFULLCAPTION As String = "SCREENFULLCAPTION"
    Public SCREENID As String = "SCREENID"
    Public SHORTHELPTEXT As String = "SHORTHELPTEXT"
    Public VIDEOURL As String = "VIDEOURL"
    Public COLUMNFULLNAME As String = "COLUMNFULLNAME"
    ''' <summary>
    ''' Read as a non-nullable Boolean only when the HasHelpText filter is True.
    ''' </summary>
    Public HASHELPTEXT As String = "HASHELPTEXT"
    Public FILEREFFULLNAME As String = "FILEREFFULLNAME"
  End Module

End Namespace
