Namespace DAL.Silos.ServiceLine
''' <summary>
''' Column names read from usp_GetServiceLine rows.
''' </summary>
Public Module Fields
    Public INHOUSEKPIDAYS As String = "INHOUSEKPIDAYS"
    Public SERVICELINEID As String = "SERVICELINEID"
    Public SERVICELINENAME As String = "SERVICELINENAME"
End Module
End Namespace
