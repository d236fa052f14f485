' Names the extension-date result columns as upper-case strings for row lookups.
Namespace DAL.Silos.ExtensionType_ExtensionDate
 Public Module Fields
  Public EXTENSIONDATE As String = "EXTENSIONDATE"
  Public EXTENSIONTYPEID As String = "EXTENSIONTYPEID"
  Public TAXYEAR As String = "TAXYEAR"
 End Module
End Namespace
