' Column-name strings used to read LifeInsuranceType DataRow fields; LIFEINSURANCETYPEID drives
' the filter.
Namespace DAL.Silos.LifeInsuranceType
    Public Module Fields
		Public LIFEINSURANCETYPEID As String = "LIFEINSURANCETYPEID"
		Public LIFEINSURANCETYPENAME As String = "LIFEINSURANCETYPENAME"
		Public ISWHOLELIFE As String = "ISWHOLELIFE"
	End Module
End Namespace
