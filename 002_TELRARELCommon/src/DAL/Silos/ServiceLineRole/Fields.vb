' Column-name constants for reading ServiceLineRole result rows by name, for example in the
' ApplyLinq row filtering.
Namespace DAL.Silos.ServiceLineRole

    Public Module Fields
        Public ROLEKPIDAYS As String = "ROLEKPIDAYS"
        Public SERVICELINEID As String = "SERVICELINEID"
        Public SERVICELINENAME As String = "SERVICELINENAME"
        Public SERVICELINEROLEID As String = "SERVICELINEROLEID"
        Public TEAMROLEID As String = "TEAMROLEID"
        Public TEAMROLENAME As String = "TEAMROLENAME"
    End Module

End Namespace
