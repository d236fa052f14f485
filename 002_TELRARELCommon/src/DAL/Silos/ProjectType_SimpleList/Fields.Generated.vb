' Column names in the usp_GetProjectType_SimpleList result. ApplyLinq reads ISACTIVE,
' PROJECTTYPEID, TAXAUTHORITYID and HASNOPARENTPROJECT, the last as a Boolean that must not be
' DBNull when that filter is on.
Imports TELRAREL.Common.DAL.Framework


Namespace DAL.Silos.ProjectType_SimpleList
	Public Module Fields


		Public ISACTIVE As String = "ISACTIVE"
		Public PROJECTTYPECODE As String = "PROJECTTYPECODE"
		Public PROJECTTYPEID As String = "PROJECTTYPEID"
		Public TAXAUTHORITYID As String = "TAXAUTHORITYID"
		Public HASPARENTPROJECT As String = "HASPARENTPROJECT"
		Public DEFAULTFILINGMETHODID As String = "DEFAULTFILINGMETHODID"
		Public ISMULTIYEAR As String = "ISMULTIYEAR"
		Public HASNOPARENTPROJECT As String = "HASNOPARENTPROJECT"

	End Module


End Namespace
