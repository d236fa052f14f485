' Upper-case column-name strings for client extension type rows, each equal to its own identifier,
' kept in one module so callers refer to result columns by name rather than by repeated literals.
Namespace DAL.Silos.ClientExtensionType
#Region "Fields"
  Public Module Fields
    Public CLIENTEXTENSIONTYPEID As String = "CLIENTEXTENSIONTYPEID"
    Public EXTENSIONDATE As String = "EXTENSIONDATE"
    Public EXTENSIONSTATUSID As String = "EXTENSIONSTATUSID"
    Public EXTENSIONTYPEID As String = "EXTENSIONTYPEID"
    Public TAXAUTHORITYID As String = "TAXAUTHORITYID"
    Public TAXAUTHORITYNAME As String = "TAXAUTHORITYNAME"
    Public TAXYEAR As String = "TAXYEAR"
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public ISFILED As String = "ISFILED"
  End Module
#End Region
End Namespace
