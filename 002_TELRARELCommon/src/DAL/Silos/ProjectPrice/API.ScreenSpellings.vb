Imports System.Runtime.CompilerServices

''' <summary>
''' ProjectPrice.Get as ProjectPrice.List asks for it: the grid's filters plus activeFlag, which the
''' procedure has no parameter for (the list passes False: every price is shown).
''' Only tried when the API's own Get does not take the arguments.
''' </summary>
Public Module ProjectPriceScreenSpellings

    <Extension>
    Public Function [Get](api As DAL.Silos.ProjectPrice.API, Optional calendarYear As Integer? = Nothing, Optional currencyID As Integer? = Nothing,
                          Optional projectComplexityID As Integer? = Nothing, Optional projectTypeID As Integer? = Nothing, Optional activeFlag As Boolean = False) As DAL.Silos.ProjectPrice.CacheItem
        Return api.Get(calendarYear, currencyID, projectComplexityID, projectTypeID)
    End Function

End Module
