' Column names used to read help-text rows by screen control.
Namespace DAL.Silos.HelpText

  Public Module Fields

    Public FILEREFID As String = "FILEREFID"
    Public HELPTEXT As String = "HELPTEXT"
    Public SCREENCONTROLID As String = "SCREENCONTROLID"
    Public VIDEOURL As String = "VIDEOURL"

  End Module

End Namespace
