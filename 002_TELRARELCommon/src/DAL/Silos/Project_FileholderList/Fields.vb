Namespace DAL.Silos.Project_FileholderList
''' <summary>
''' Column names of usp_GetProject_FileholderList rows that the API filters on. (The silo's other
''' copy of this module stands in Project_FileholderList.2.vb, which is left out of the build
''' because its CacheItem duplicates the one in Project_FileholderList.vb.)
''' </summary>
Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public PROJECTSTATUSID As String = "PROJECTSTATUSID"
    Public PROJECTTYPEID As String = "PROJECTTYPEID"
    Public TAXAUTHORITYID As String = "TAXAUTHORITYID"
End Module
End Namespace
