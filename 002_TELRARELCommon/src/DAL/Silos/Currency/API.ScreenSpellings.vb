Imports System.Runtime.CompilerServices

''' <summary>
''' Currency.Get as ProjectPrice.List asks for its grid combo: the currency and selection flags that
''' the procedure has no parameter for.
''' Only tried when the API's own Get does not take the arguments.
''' </summary>
Public Module CurrencyScreenSpellings

    <Extension>
    Public Function [Get](api As DAL.Silos.Currency.API, currencyID As Integer?, isSelect As Boolean, Optional requiresAdminUserOrHasGroup As Boolean = False,
                          Optional topNumber As Integer? = Nothing) As DAL.Silos.Currency.CacheItem
        Return api.Get(currencyID)
    End Function

End Module
