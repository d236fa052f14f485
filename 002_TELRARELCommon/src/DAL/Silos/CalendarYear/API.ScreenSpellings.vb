Imports System.Runtime.CompilerServices

''' <summary>
''' CalendarYear.Get as ProjectPrice.List asks for its grid combo: selection flags that the procedure
''' has no parameter for; every calendar year is returned.
''' Only tried when the API's own Get does not take the arguments.
''' </summary>
Public Module CalendarYearScreenSpellings

    <Extension>
    Public Function [Get](api As DAL.Silos.CalendarYear.API, isSelect As Boolean, Optional activeOnly As Boolean = False, Optional requiresAdminUserOrHasGroup As Boolean = False,
                          Optional forMaintScreen As Boolean = False, Optional adhoc As Boolean = False, Optional excludeQuote As Boolean = False, Optional isManageable As Boolean = False) As DAL.Silos.CalendarYear.CacheItem
        Return api.Get()
    End Function

End Module
