' Column names of the TaxDependent_CodeGen result table, held as public module strings;
' CacheItem.ApplyLinq reads ISACTIVE and ISNOTACTIVE from here to filter rows.
Namespace DAL.Silos.TaxDependent_CodeGen
Public Module Fields
    Public SOCIALSECURITYNO As String = "SOCIALSECURITYNO"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public BIRTHDATEUSTEXT As String = "BIRTHDATEUSTEXT"
    Public COMPOSITERELATIONSHIPTEXT As String = "COMPOSITERELATIONSHIPTEXT"
    Public FIRSTNAME As String = "FIRSTNAME"
    Public LASTNAME As String = "LASTNAME"
    Public MIDDLEINITIAL As String = "MIDDLEINITIAL"
    Public ISACTIVE As String = "ISACTIVE"
    Public ISNOTACTIVE As String = "ISNOTACTIVE"
End Module
End Namespace
