Imports System.Runtime.CompilerServices

''' <summary>
''' ProjectType_SimpleList.Get under the names the screens give it (ProjectPrice.List: activeFlag,
''' projectPoolID, requireAllBusPoolManager; Project_Fileholder.List: includeBlankSelectRow,
''' taxAuthorityId, includeAllOptionRow). The type, tax authority and active flag filter; the others
''' have no procedure parameter.
''' Only tried when the API's own Get does not take the arguments.
''' </summary>
Public Module ProjectType_SimpleListScreenSpellings

    <Extension>
    Public Function [Get](api As DAL.Silos.ProjectType_SimpleList.API, Optional activeFlag As Boolean = False, Optional projectPoolID As Integer? = Nothing,
                          Optional projectTypeID As Integer? = Nothing, Optional requireAllBusPoolManager As Boolean = False, Optional includeBlankSelectRow As Boolean = False,
                          Optional taxAuthorityId As Integer? = Nothing, Optional includeAllOptionRow As Boolean = False) As DAL.Silos.ProjectType_SimpleList.CacheItem
        Return api.Get(IsActive:=activeFlag, ProjectTypeID:=projectTypeID, TaxAuthorityID:=taxAuthorityId)
    End Function

End Module
