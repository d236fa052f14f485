' Holds one string field per name, each initialised to its own member name, so other code can use
' these members instead of repeating the literal text.
Namespace DAL.Silos.ClientExtensionType_List
    ''' <summary>
    ''' Module members are shared and need no instance; because these fields are Public and neither
    ''' Const nor ReadOnly, any assignment at runtime changes the value for every caller.
    ''' </summary>
    Public Module Fields
        ''' <summary>
        ''' Each value must keep matching its member's spelling exactly, uppercase included, since
        ''' any lookup that uses it passes this text and nothing else.
        ''' </summary>
        Public CLIENTEXTENSIONTYPEID As String = "CLIENTEXTENSIONTYPEID"
        Public EXTENSIONDATE As String = "EXTENSIONDATE"
        Public EXTENSIONSTATUSID As String = "EXTENSIONSTATUSID"
        Public EXTENSIONTYPEID As String = "EXTENSIONTYPEID"
        Public TAXAUTHORITYID As String = "TAXAUTHORITYID"
        Public TAXAUTHORITYNAME As String = "TAXAUTHORITYNAME"
        Public TAXYEAR As String = "TAXYEAR"
        Public ADMINUID As String = "ADMINUID"
        Public EXTENSIONSTATUSNAME As String = "EXTENSIONSTATUSNAME"
        Public EXTENSIONTYPENAME As String = "EXTENSIONTYPENAME"
        Public TAXCONTACTUID As String = "TAXCONTACTUID"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
        Public CLIENTID As String = "CLIENTID"
        Public CLIENTNAME As String = "CLIENTNAME"
        Public ADDEDTEXT As String = "ADDEDTEXT"
        Public LASTUPDATEDTEXT As String = "LASTUPDATEDTEXT"
        Public CLIENTREF As String = "CLIENTREF"
    End Module
End Namespace
