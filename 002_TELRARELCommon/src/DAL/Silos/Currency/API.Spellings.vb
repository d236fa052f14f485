Imports System.Runtime.CompilerServices

''' <summary>
''' Currency.Get under the argument names the DataSubmission report templates give it: the
''' currency as id, with flags (isOverseas, isUSD) that the procedure has no parameter for; the
''' templates pass each as False. Only tried when the API's own Get does not take the arguments.
''' </summary>
Friend Module CurrencySpellings

    <Extension>
    Friend Function [Get](api As DAL.Silos.Currency.API, Optional CurrencyID As Integer? = Nothing, Optional WebUID As Integer? = Nothing,
                          Optional id As Integer? = Nothing, Optional isOverseas As Boolean = False, Optional isUSD As Boolean = False) As DAL.Silos.Currency.CacheItem
        Return api.Get(If(CurrencyID, id), WebUID:=WebUID)
    End Function

End Module
