' Upper-case name strings, one for each of the six parameters that Save sends to its stored
' procedure.
Namespace DAL.Silos.DBUserTeamRole
	Public Module Fields
		Public DBUSERID As String = "DBUSERID"
		Public DBUSERTEAMROLEID As String = "DBUSERTEAMROLEID"
		Public MAXPROJECTCOMPLEXITYID As String = "MAXPROJECTCOMPLEXITYID"
		Public TEAMROLEID As String = "TEAMROLEID"
		Public TARGETWORKLOADPERCENT As String = "TARGETWORKLOADPERCENT"
		Public TAXAUTHORITYID As String = "TAXAUTHORITYID"
	End Module
End Namespace
