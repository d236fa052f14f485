Imports System.Runtime.CompilerServices

''' <summary>
''' TaxReturn_USProperty.Get with TaxReturnID given as nTaxReturnID (a DataSubmission report template's name for it). Only
''' tried when the API's own Get does not take the arguments.
''' </summary>
Friend Module TaxReturn_USPropertySpellings

    <Extension>
    Friend Function [Get](api As DAL.Silos.TaxReturn_USProperty.API, nTaxReturnID As Integer?, Optional WebUID As Integer? = Nothing) As DAL.Framework.CacheItem
        Return api.Get(TaxReturnID:=nTaxReturnID, WebUID:=WebUID)
    End Function

End Module
