' Holds the column names for tax return type rows as public module strings, each equal to its own
' identifier.
Namespace DAL.Silos.TaxReturnType
Public Module Fields
    Public TAXRETURNTYPEID          As String = "TAXRETURNTYPEID"
    Public TAXRETURNTYPENAME        As String = "TAXRETURNTYPENAME"
    Public ISMASTER                 As String = "ISMASTER"
    Public ISNOTMASTER              As String = "ISNOTMASTER"
    Public TAXRETURNTYPEFULLNAME    As String = "TAXRETURNTYPEFULLNAME"
    Public VERSIONNO                As String = "VERSIONNO"
End Module
End Namespace
