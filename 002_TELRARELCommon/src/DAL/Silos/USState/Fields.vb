' Column names of the US state result table, used to read fields from cached rows.
Imports TELRAREL.Common.DAL.Bases
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.USState
Public Module Fields
    Public USSTATEID As String = "USSTATEID"
    Public USSTATENAME As String = "USSTATENAME"
    Public USSTATECODE As String = "USSTATECODE"
    Public HASSTATEFILING As String = "HASSTATEFILING"
End Module
End Namespace
