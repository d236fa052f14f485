' Names project efficiency result columns as upper-case module-level strings, each value spelled
' the same as its member, so callers avoid repeating literal column names.
Namespace DAL.Silos.ProjectEfficiency
Public Module Fields
	Public CLIENTID As String = "CLIENTID"
	Public EFFICIENCYHOURS As String = "EFFICIENCYHOURS"
	Public OVERRIDEEFFICIENCYHOURS As String = "OVERRIDEEFFICIENCYHOURS"
	Public PROJECTCOMPLEXITYNAME As String = "PROJECTCOMPLEXITYNAME"
	Public PROJECTEFFICIENCYID As String = "PROJECTEFFICIENCYID"
	Public PROJECTFULLNAME As String = "PROJECTFULLNAME"
	Public TEAMMEMBERUSERDISPLAYNAME As String = "TEAMMEMBERUSERDISPLAYNAME"
	Public TEAMROLENAME As String = "TEAMROLENAME"
	Public NOTES As String = "NOTES"
End Module
End Namespace
