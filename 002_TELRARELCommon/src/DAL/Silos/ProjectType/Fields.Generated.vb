' Column names in the usp_GetProjectType result, kept in one place so row lookups match the
' DataTable's columns. ApplyLinq reads ISACTIVE, PROJECTTYPEID and TAXAUTHORITYID.
Imports TELRAREL.Common.DAL.Framework


Namespace DAL.Silos.ProjectType
	Public Module Fields


		Public DEFAULTDUEDAY As String = "DEFAULTDUEDAY"
		Public DEFAULTDUEMONTHID As String = "DEFAULTDUEMONTHID"
		Public DEFAULTFILINGMETHODID As String = "DEFAULTFILINGMETHODID"
		Public HASPARENTPROJECT As String = "HASPARENTPROJECT"
		''' <summary>
		''' ApplyLinq reads this column as a non-nullable Boolean, so a DBNull here makes the filter
		''' throw when IsActive is True.
		''' </summary>
		Public ISACTIVE As String = "ISACTIVE"
		Public ISMULTIYEAR As String = "ISMULTIYEAR"
		Public PROJECTTYPECODE As String = "PROJECTTYPECODE"
		Public PROJECTTYPEID As String = "PROJECTTYPEID"
		Public PROJECTTYPENAME As String = "PROJECTTYPENAME"
		Public TAXAUTHORITYID As String = "TAXAUTHORITYID"
		Public DEFAULTDUEMONTHNAME As String = "DEFAULTDUEMONTHNAME"
		Public DEFAULTFILINGMETHODNAME As String = "DEFAULTFILINGMETHODNAME"
		Public TAXAUTHORITYNAME As String = "TAXAUTHORITYNAME"
		Public FILTEREXTENSIONTYPEID As String = "FILTEREXTENSIONTYPEID"
		Public DEFAULTDUEYEAROFFSET As String = "DEFAULTDUEYEAROFFSET"

	End Module


End Namespace
