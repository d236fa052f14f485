' Upper-case column name constants, one for each value that Save sends to its procedure.
Namespace DAL.Silos.ProjectTypeEfficiency
    Public Module Fields
        Public EFFICIENCYHOURS As String = "EFFICIENCYHOURS"
        Public PROJECTCOMPLEXITYID As String = "PROJECTCOMPLEXITYID"
        Public PROJECTTYPEEFFICIENCYID As String = "PROJECTTYPEEFFICIENCYID"
        Public PROJECTTYPEID As String = "PROJECTTYPEID"
        Public TEAMROLEID As String = "TEAMROLEID"
    End Module
End Namespace
