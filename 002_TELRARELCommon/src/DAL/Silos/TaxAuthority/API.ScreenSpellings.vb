Imports System.Runtime.CompilerServices

''' <summary>
''' TaxAuthority.Get as Project_Fileholder.List asks for it: includeBlankSelectRow, which the procedure
''' has no parameter for, and the tax authority.
''' Only tried when the API's own Get does not take the arguments.
''' </summary>
Public Module TaxAuthorityScreenSpellings

    <Extension>
    Public Function [Get](api As DAL.Silos.TaxAuthority.API, includeBlankSelectRow As Boolean, Optional taxAuthorityId As Integer? = Nothing) As DAL.Silos.TaxAuthority.CacheItem
        Return api.Get(TaxAuthorityID:=taxAuthorityId)
    End Function

End Module
