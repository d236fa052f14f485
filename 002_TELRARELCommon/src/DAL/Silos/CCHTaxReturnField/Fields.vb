' Holds the upper-case column names of CCHTaxReturnField result rows as strings;
' CacheItem.ApplyLinq reads FRAGMENTID from this module to filter cached rows by fragment.
Namespace DAL.Silos.CCHTaxReturnField

    Public Module Fields
        Public FIELDNAME As String = "FIELDNAME"
        Public TAXRETURNFIELDID As String = "TAXRETURNFIELDID"
        Public TAXRETURNWORKSHEETSECTIONID As String = "TAXRETURNWORKSHEETSECTIONID"
        Public WORKSHEETNAME As String = "WORKSHEETNAME"
        Public WORKSHEETSECTIONNAME As String = "WORKSHEETSECTIONNAME"
        Public FRAGMENTID As String = "FRAGMENTID"
        Public GRIDNAME As String = "GRIDNAME"
        Public WORKSHEETSUBSECTIONNAME As String = "WORKSHEETSUBSECTIONNAME"
    End Module

End Namespace
