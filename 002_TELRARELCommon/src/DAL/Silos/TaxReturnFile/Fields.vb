' Column names for reading tax return file rows, each value equal to its member name;
' CacheItem.ApplyLinq filters on CLIENTID, TAXRETURNFILEID, TAXRETURNID and FILESUBTYPEID.
Namespace DAL.Silos.TaxReturnFile
    Public Module Fields
        Public FILESUBTYPENAME As String = "FILESUBTYPENAME"
        Public TAXRETURNFILEID As String = "TAXRETURNFILEID"
        Public TAXRETURNID As String = "TAXRETURNID"
        Public CLIENTID As String = "CLIENTID"
        Public FILESUBTYPEID As String = "FILESUBTYPEID"
        Public ISNOTDATASUBMISSION As String = "ISNOTDATASUBMISSION"
        Public FILEREFID As String = "FILEREFID"
        Public FILESIZEMB As String = "FILESIZEMB"
        Public LASTUPDATEDTEXT As String = "LASTUPDATEDTEXT"
        Public FILENAMEANDEXTENSION As String = "FILENAMEANDEXTENSION"
        Public FILEREFFULLNAME As String = "FILEREFFULLNAME"
    End Module
End Namespace
