Imports System.Runtime.CompilerServices

''' <summary>
''' Country.Get under the argument names the DataSubmission report templates give it: the country
''' as id, with flags (isOverseas, isMostRecentPayroll, isADPIsPayrollCountry, primaryOnly,
''' mirrorOntoPrimary, countryBySubdivisionID) that the procedure has no parameter for; the
''' templates pass each as False. Only tried when the API's own Get does not take the arguments.
''' </summary>
Friend Module CountrySpellings

    <Extension>
    Friend Function [Get](api As DAL.Silos.Country.API, Optional CountryID As Integer? = Nothing, Optional WebUID As Integer? = Nothing,
                          Optional id As Integer? = Nothing, Optional isOverseas As Boolean = False, Optional isMostRecentPayroll As Boolean = False,
                          Optional isADPIsPayrollCountry As Boolean = False, Optional primaryOnly As Boolean = False, Optional mirrorOntoPrimary As Boolean = False,
                          Optional countryBySubdivisionID As Boolean = False) As DAL.Silos.Country.CacheItem
        Return api.Get(If(CountryID, id), WebUID:=WebUID)
    End Function

End Module
