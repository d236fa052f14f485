' Column names of the TeamRole result table; ApplyLinq reads the role ID and both flag columns.
Namespace DAL.Silos.TeamRole
    Public Module Fields
        Public TEAMROLEID As String = "TEAMROLEID"
        Public TEAMROLENAME As String = "TEAMROLENAME"
        Public HASROLEKPI As String = "HASROLEKPI"
        Public HASQUALITYRATING As String = "HASQUALITYRATING"
    End Module
End Namespace
