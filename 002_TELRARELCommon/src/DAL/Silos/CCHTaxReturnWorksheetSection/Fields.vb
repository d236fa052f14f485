' Names the columns of the worksheet section result table as public string fields; ApplyLinq reads
' FRAGMENTID from here when it filters cached rows by fragment.
Namespace DAL.Silos.CCHTaxReturnWorksheetSection
Public Module Fields
    ' Standard Column Fields
    Public FRAGMENTID As String = "FRAGMENTID"
    Public TAXRETURNWORKSHEETSECTIONID As String = "TAXRETURNWORKSHEETSECTIONID"
    Public WORKSHEETSECTIONNAME As String = "WORKSHEETSECTIONNAME"
    Public WORKSHEETSECTIONFULLNAME As String = "WORKSHEETSECTIONFULLNAME"
    Public SORTORDER As String = "SORTORDER"
    Public GRIDNAME As String = "GRIDNAME"
    Public WORKSHEETSUBSECTIONNAME As String = "WORKSHEETSUBSECTIONNAME"

End Module
End Namespace
