Imports System.Runtime.CompilerServices

''' <summary>
''' TaxReturn_NonUSCapitalGainNonProperty.Get with TaxReturnID given as _taxReturnID (a DataSubmission report template's name for it). Only
''' tried when the API's own Get does not take the arguments.
''' </summary>
Friend Module TaxReturn_NonUSCapitalGainNonPropertySpellings

    <Extension>
    Friend Function [Get](api As DAL.Silos.TaxReturn_NonUSCapitalGainNonProperty.API, _taxReturnID As Integer?, Optional WebUID As Integer? = Nothing) As DAL.Framework.CacheItem
        Return api.Get(TaxReturnID:=_taxReturnID, WebUID:=WebUID)
    End Function

End Module
